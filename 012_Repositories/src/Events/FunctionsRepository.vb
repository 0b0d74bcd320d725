Imports System.Data.Entity
Imports System.Linq.Expressions
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums.Events
Imports Models.Events
Imports Repositories.Events
Imports Utilities

Namespace Events

	''' <summary>
	''' Keeps pending additions, edits and deletions of event functions in memory, merges them into
	''' every read, and applies them to a caller-supplied context only when SaveChanges is called;
	''' ClearChanges discards them.
	''' </summary>
	Public Class FunctionsRepository
		Implements IFunctionsRepository

	#Region "Construction"

		Public Sub New(contextFactory As Func(Of Entities))

			If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

			_contextFactory = contextFactory

		End Sub

	#End Region

	#Region "Fields"

		''' <summary>
		''' The one-argument GetEventFunctions invokes this factory to get a fresh context, which is
		''' disposed once the read finishes.
		''' </summary>
		Private _contextFactory As Func(Of Entities)
		
		''' <summary>
		''' Holds functions loaded from the database and edited afterwards; a HashSet, so marking
		''' one function twice leaves a single entry.
		''' </summary>
		Private _changed As New HashSet(Of EventFunction)
		''' <summary>
		''' Holds only ids, because removing a row needs nothing but its key.
		''' </summary>
		Private _deleted As New HashSet(Of Guid)
		''' <summary>
		''' Holds functions that have never been written to the database; deleting one simply drops
		''' it from here.
		''' </summary>
		Private _new As New HashSet(Of EventFunction)

	#End Region

	#Region "Functions"

		Public Sub Add(function_ As EventFunction) Implements IFunctionsRepository.Add
			If function_ Is Nothing Then Exit Sub

			_new.Add(function_)

		End Sub
		Public Sub Delete(function_ As EventFunction) Implements IFunctionsRepository.Delete
			' A null function or an id already marked for deletion makes the call a no-op.
			If function_ Is Nothing OrElse _deleted.Contains(function_.Id) Then Exit Sub

			' An unsaved function has no row to remove. For example, Add(f) followed by Delete(f)
			' leaves f in none of the three sets, so SaveChanges inserts nothing.
			If _new.Contains(function_) Then
				_new.Remove(function_)
			Else
				_deleted.Add(function_.Id)
			End If

			' This stops SaveChanged from updating a row that is being removed.
			_changed.Remove(function_)

		End Sub
		Public Sub MarkAsChanged(function_ As EventFunction) Implements IFunctionsRepository.MarkAsChanged
			' New functions are inserted with their current values anyway; tracking them as
			' changed as well would list them twice in GetEventFunctions.
			If function_ Is Nothing OrElse _new.Contains(function_) Then Exit Sub

			_changed.Add(function_)

		End Sub
		Public Function GetEventFunctions(eventId As Guid) As IList(Of EventFunction) Implements IFunctionsRepository.GetEventFunctions

			' Changed ids are excluded because their in-memory versions are appended below, and
			' deleted ids are excluded so they vanish from results before saving.
			Dim ignore = _changed.Select(Function(x) x.Id).Union(_deleted)
			Dim query = GetFunctions(Function(x) Not ignore.Contains(x.FunctionUID) AndAlso x.EventUID = eventId)

			Dim predicate = Function(x As EventFunction) x.EventId = eventId

			' For database rows A, B and C of the event, with B changed, C deleted and D new, the
			' result is A, then B from memory, then D; nothing is sorted.
			query.AddRange(_changed.Where(predicate))
			query.AddRange(_new.Where(predicate))

			Return query

		End Function
		''' <summary>
		''' Performs the same merge but reads through the caller's context, which is neither created
		''' nor disposed here.
		''' </summary>
		Public Function GetEventFunctions(context As Entities, eventId As Guid) As IList(Of EventFunction)

			Dim ignore = _changed.Select(Function(x) x.Id).Union(_deleted)
			Dim query = GetFunctions(context, Function(x) Not ignore.Contains(x.FunctionUID) AndAlso x.EventUID = eventId)

			Dim predicate = Function(x As EventFunction) x.EventId = eventId

			query.AddRange(_changed.Where(predicate))
			query.AddRange(_new.Where(predicate))

			Return query

		End Function
		Private Function GetFunctions(query As Expression(Of Func(Of Lorvator.DataModels.HumanResources.EventFunctions, Boolean))) As List(Of EventFunction)

			' The List is fully built before the using block disposes the context.
			Using context = _contextFactory.Invoke
				context.SetAsReadOnly()
				Return GetFunctions(context, query)
			End Using

		End Function
		Private Function GetFunctions(context As Entities, query As Expression(Of Func(Of Lorvator.DataModels.HumanResources.EventFunctions, Boolean))) As List(Of EventFunction)

			' The projection is part of the LINQ to Entities query, so it returns plain
			' EventFunction objects that the context does not track.
			Dim functions = context _
					.EventFunctionsSet _
					.Where(query) _
					.Select(Function(f) New EventFunction With {
						.BusinessId = f.BetriebUID,
						.BusinessName = f.FST_Betriebe.Bezeichnung,
						.CategoryId = f.KategorieUID,
						.CategoryName = f.Kategorien.Bezeichnung,
						.Color = f.Farbe,
						.ContactId = f.AnsprechpartnerUID,
						.ContactName = f.Ansprechpartner.Rufname,
						.DepartmentId = f.AbteilungUID,
						.DepartmentName = f.FST_Abteilungen.Bezeichnung,
						.EditorId = f.BearbeiterUID,
						.EditorName = f.ADR_Beschäftigungen.ADR.Rufname,
						.EventId = f.EventUID,
						.From = f.Von,
						.GroupId = f.GruppeUID,
						.GroupName = f.Gruppen.Bezeichnung,
						.Id = f.FunctionUID,
						.Name = f.Bezeichnung,
						.ParentId = f.ParentUID,
						.Shortname = f.Kürzel,
						.SortId = f.SortId,
						.State = CType(f.Status, FunctionStates),
						.TeamId = f.TeamUID,
						.TeamName = f.FST_Teams.Bezeichnung,
						.Text = f.Text,
						.TypeIcon = f.Typen.Symbole.SymbolKlein,
						.TypeId = f.TypUID,
						.Until = f.Bis
					}) _
					.ToList

			' All department colors are fetched in one query and matched in memory, instead of
			' joining per function.
			Dim departmentColors = context.FST_AbteilungenSet.Select(Function(x) New With {.AbteilungUID = x.AbteilungUID, .Farbe = x.Farbe}).ToDictionary(Function(x) x.AbteilungUID, Function(x) x.Farbe)

			For Each item In functions

				' Functions without a department get -1 as their color.
				item.DepartmentColor = If(item.DepartmentId.HasValue, departmentColors(item.DepartmentId.Value), -1)

			Next

			Return functions

		End Function

	#End Region

	#Region "Save and Clear"

		''' <summary>
		''' Touches only the pending sets. SaveChanges never clears them, so without this call a
		''' second save would stage the same edits again.
		''' </summary>
		Public Sub ClearChanges() Implements IFunctionsRepository.ClearChanges

			_changed.Clear()
			_deleted.Clear()
			_new.Clear()

		End Sub
		''' <summary>
		''' Stages updates, then removals, then inserts on the context; this method does not commit
		''' the context itself.
		''' </summary>
		Public Sub SaveChanges(context As Entities)

			If _changed.Count > 0 Then SaveChanged(context)
			If _deleted.Count > 0 Then SaveDeleted(context)
			If _new.Count > 0 Then SaveNew(context)

		End Sub
		Private Sub SaveChanged(context As Entities)

			Dim ids = _changed.Select(Function(x) x.Id)
			' Loads the tracked entities for all changed ids in a single query, keyed by id, so
			' that the assignments below get persisted.
			Dim functions = context.EventFunctionsSet.Where(Function(x) ids.Contains(x.FunctionUID)).ToDictionary(Function(x) x.FunctionUID, Function(x) x)

			Dim function_ As Lorvator.DataModels.HumanResources.EventFunctions = Nothing

			For Each function__ In _changed

				' A changed function whose row no longer exists is skipped.
				If functions.TryGetValue(function__.Id, function_) Then
					function_.AbteilungUID = function__.DepartmentId
					function_.AnsprechpartnerUID = function__.ContactId
					function_.BearbeiterUID = function__.EditorId
					function_.BetriebUID = function__.BusinessId
					function_.Bezeichnung = function__.Name
					function_.Bis = function__.Until
					function_.EventUID = function__.EventId
					function_.Farbe = function__.Color
					function_.FunctionUID = function__.Id
					function_.GruppeUID = function__.GroupId
					function_.KategorieUID = function__.CategoryId
					function_.Kürzel = function__.Shortname
					function_.ParentUID = function__.ParentId
					function_.SortId = function__.SortId
					function_.Status = function__.State
					function_.TeamUID = function__.TeamId
					function_.Text = function__.Text
					function_.TypUID = function__.TypeId
					function_.Von = function__.From
				End If

			Next

		End Sub
		Private Sub SaveDeleted(context As Entities)

			' Rows are loaded and then removed; ids that have no row have no effect.
			context.EventFunctionsSet.RemoveRange(context.EventFunctionsSet.Where(Function(x) _deleted.Contains(x.FunctionUID)).ToList)

		End Sub
		Private Sub SaveNew(context As Entities)

			' The Select is lazy; AddRange enumerates it once and creates one entity for each new
			' function.
			Dim functions = _new.Select(
					Function(f) New Lorvator.DataModels.HumanResources.EventFunctions With {
						.AbteilungUID = f.DepartmentId,
						.AnsprechpartnerUID = f.ContactId,
						.BearbeiterUID = f.EditorId,
						.BetriebUID = f.BusinessId,
						.Bezeichnung = f.Name,
						.Bis = f.Until,
						.EventUID = f.EventId,
						.Farbe = f.Color,
						.FunctionUID = f.Id,
						.GruppeUID = f.GroupId,
						.KategorieUID = f.CategoryId,
						.Kürzel = f.Shortname,
						.ParentUID = f.ParentId,
						.SortId = f.SortId,
						.Status = f.State,
						.TeamUID = f.TeamId,
						.Text = f.Text,
						.TypUID = f.TypeId,
						.Von = f.From
					}
				)

			context.EventFunctionsSet.AddRange(functions)

		End Sub

	#End Region

	End Class

End Namespace
