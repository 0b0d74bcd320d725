Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.MeetingManagement
Imports Repositories.ExtensionMethods
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports ExtensionMethods

Namespace MeetingManagement
	''' <summary>
	''' Dieses Repository stellt Methoden zur Verwaltung von Termin-Tops-Einträgen
	''' bereit.
	''' </summary>
	''' <seealso cref="ITopsRepository"/>
	<RepositoryComponent>
	Public Class TopsRepository
		Implements ITopsRepository, IDataComponent

		''' <summary>
		''' The factory is called once per operation, and each operation disposes its own context.
		''' </summary>
		Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
			_contextFactory = contextFactory
		End Sub

		''' <summary>
		''' Hier wird eine Funktion aufbewahrt, welche dazu dient, den Datenbank-Kontext
		''' zu erzeugen, der von diesem Repository für Datenbank-Operationen benötigt
		''' wird.
		''' </summary>
		Private _contextFactory As Func(Of Entities)
		''' <summary>
		''' Hier werden die geänderten Tops aufbewahrt.
		''' </summary>
		Private _changedTops As New HashSet(Of MeetingTop)
		''' <summary>
		''' Hier werden die gelöschten Tops aufbewahrt.
		''' </summary>
		Private _deletedTops As New HashSet(Of Guid)
		''' <summary>
		''' Hier werden die neuen Tops aufbewahrt.
		''' </summary>
		Private _newTops As New HashSet(Of MeetingTop)

		''' <summary>
		''' Markiert die given Top als neu.
		''' </summary>
		''' <param name="top">Top, der als neu markiert werden soll.</param>
		Public Sub Add(top As MeetingTop) Implements ITopsRepository.Add
			If top IsNot Nothing AndAlso Not _newTops.Contains(top) Then _newTops.Add(top)
		End Sub

		''' <summary>
		''' Vermerkt den given Top als gelöscht.
		''' </summary>
		''' <param name="top">Top, der als gelöscht markiert werden soll.</param>
		Public Sub Delete(top As MeetingTop) Implements ITopsRepository.Delete
			If top IsNot Nothing Then
				' A top that was only added is just forgotten, because there is no row to delete.
				If _newTops.Contains(top) Then
					_newTops.Remove(top)
				Else
					_deletedTops.Add(top.TopUID)
				End If
				_changedTops.Remove(top)
			End If
		End Sub

		''' <summary>
		''' Markiert den given Top als geändert.
		''' </summary>
		''' <param name="top">Den Top, welcher als geändert markiert werden soll.</param>
		Public Sub MarkAsChanged(top As MeetingTop) Implements ITopsRepository.MarkAsChanged
			If top IsNot Nothing AndAlso Not _changedTops.Contains(top) Then _changedTops.Add(top)
		End Sub

		''' <summary>
		''' Diese Funktion liefert eine ID, welche noch kein Top verwendet.
		''' </summary>
		''' <returns>Für diese Funktion wird die TopUID-Eigenschaft der
		'''  Top-Objekte, die noch gespeichert werden sollen genauso, wie solche,
		''' deren Id bereits vergeben ist berücksichtigt. Aus diesem Grund kann man
		''' sich darauf verlassen, dass die Funktion einen garantiert noch nicht
		''' vergebenen Id zurückliefert.</returns>
		Public Function GetNewUniqueId() As Guid Implements ITopsRepository.GetNewUniqueId
			Using context = _contextFactory()
				context.SetAsReadOnly()
				' This loads every stored id into memory. Ids of pending new tops are added so
				' that an id handed out but not yet saved is not reused.
				Dim storedIds = context.TerminTopsSet.Select(Function(x) x.TerminTopUID).ToList()
				Dim newIds = _newTops.Select(Function(x) x.TopUID)
				Dim existingIds = storedIds.Union(newIds)
				Dim id = Guid.NewGuid()
				While existingIds.Contains(id)
					id = Guid.NewGuid()
				End While
				Return id
			End Using
		End Function

		''' <summary>
		''' Diese Methode liefert -- falls vorhanden -- den Top mit der given ID. Falls
		''' kein Eintrag mit der given ID vorliegt, so wird Nothing zurückgeliefert.
		''' </summary>
		''' <param name="id">Id des Eintrgs, welcher zurückgeliefert werden soll.</param>
		''' <returns>Falls vorhanden, so wird der Eintrag zurückgeliefert. Andernfalls
		'''  wird Nothing zurückgeliefert.</returns>
		Public Function GetTop(id As Guid) As MeetingTop Implements ITopsRepository.GetTop
			Dim result As MeetingTop
			' Pending changed and new tops take precedence over the stored row with the same id.
			result = _changedTops.
				Union(_newTops).
				Where(Function(x) x.TopUID = id).
				FirstOrDefault()
			If result Is Nothing AndAlso Not _deletedTops.Contains(id) Then
				Using context = _contextFactory()
					result = GetTops(context).FirstOrDefault(Function(x) x.TopUID = id)
				End Using
			End If
			Return result
		End Function

		''' <summary>
		''' Diese Methode liefert die im Repository abgespeicherten Tops zurück.
		''' </summary>
		''' <param name="meetingUID">GUID des Meetings, zu welchem die Tops gelesen
		''' werden sollen.</param>
		''' <returns>Die gelesenen Tops.</returns>
		Public Function GetMeetingTops(meetingUID As Guid) As IEnumerable(Of MeetingTop) _
			Implements ITopsRepository.GetMeetingTops

			Dim result As IEnumerable(Of MeetingTop)
			Using context = _contextFactory()
				context.SetAsReadOnly()
				Dim changedOrDeletedTops = _changedTops.
					Select(Function(x) x.TopUID).
					Union(_deletedTops)

				Dim query = GetTops(context)

				' Database rows for changed or deleted tops are left out here because the
				' in-memory versions replace or hide them. The later Union and Where run lazily
				' over the live change sets, so those sets are read only when the caller
				' enumerates the result.
				result = query.
					Where(Function(x) x.MeetingUID = meetingUID AndAlso
						Not changedOrDeletedTops.Contains(x.TopUID)).
					ToList().
					Union(_newTops).
					Union(_changedTops).
					Where(Function(x) x.MeetingUID = meetingUID AndAlso
						Not _deletedTops.Contains(x.TopUID))
			End Using
			Return result
		End Function

		''' <summary>
		''' Liefert eine Query-Funktion, mittels derer die Tops gelesen werden können.
		''' </summary>
		''' <param name="context">Datenbank-Kontext, um die Query abfeuern zu
		''' können.</param>
		''' <returns>Top-Query.</returns>
		Private Function GetTops(context As Entities) As IQueryable(Of MeetingTop)
			Return context.TerminTopsSet.
				AsNoTracking().
				Select(Function(x) New MeetingTop() With {
					.Color = x.Farbe,
					.Comment = x.Kommentar,
					.CreatedAt = x.ErstelltAm,
					.CreatorUID = x.ErstelltVon,
					.MeetingUID = x.TerminUID,
					.ParentUID = If(x.ParentTopUID, Guid.Empty),
					.Priority = x.Prio,
					.Shortname = x.Kürzel,
					.SortId = x.SortId,
					.State = CType(x.Status, TerminAgendaStatus),
					.Text = x.Text,
					.Title = x.Titel,
					.TopUID = x.TerminTopUID
				})
		End Function

		''' <summary>
		''' Diese Methode löscht die vom Repository bisher vorgehaltenen
		''' Änderungsinformationen.
		''' </summary>
		Public Sub ClearChanges() Implements ITopsRepository.ClearChanges,
			Models.IRepository.ClearChanges
			_changedTops.Clear()
			_deletedTops.Clear()
			_newTops.Clear()
		End Sub

		''' <summary>
		''' Methode, um Datenbankänderungen zu speichern.
		''' </summary>
		Public Sub SaveChanges() Implements ITopsRepository.SaveChanges,
			Models.IRepository.SaveChanges
			' The change lists are cleared only after context.SaveChanges succeeds. If saving
			' throws, they are kept and the save can be repeated.
			Using context = _contextFactory()
				' The connection is opened explicitly so the lookups in SaveChangedTops and
				' SaveDeletedTops and the final save share one connection.
				context.Database.Connection.Open()
				SaveChanges(context)
				context.SaveChanges()
				ClearChanges()
			End Using
		End Sub

		''' <summary>
		''' Diese Methode speichert die Änderungen, welche dem Repository bekannt
		''' gemacht wurden in der Datenbank ab.
		''' </summary>
		''' <param name="context">Datenbank-Kontext, an welchem die Speicherungen
		''' vorgenommen werden sollen.</param>
		Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
			SaveChanges(context.EntitiesContext)
		End Sub

		''' <summary>
		''' Diese Methode speichert die Änderungen, welche dem Repository bekannt
		''' gemacht wurden in der Datenbank ab.
		''' </summary>
		''' <param name="context">Datenbank-Kontext, an welchem die Speicherungen
		''' vorgenommen werden sollen.</param>
		Public Sub SaveChanges(context As Entities)
			' Order matters only in part. Delete removes a top from _changedTops, so a deleted top
			' is never updated, and a deleted top that was only new never reaches the database.
			If _changedTops.Count > 0 Then SaveChangedTops(context)
			If _deletedTops.Count > 0 Then SaveDeletedTops(context)
			If _newTops.Count > 0 Then SaveNewTops(context)
		End Sub

		''' <summary>
		''' This method saves the changed tops.
		''' </summary>
		''' <param name="context">Database-context the method uses to store the changes.</param>
		Public Sub SaveChangedTops(context As Entities)
			' New tops have no database row yet, so they are not looked up. If a top is both new
			' and changed, SaveNewTops inserts it with its current values.
			Dim existingIds = _changedTops.Except(_newTops).Select(Function(x) x.TopUID)
			Dim existingEntries = context.TerminTopsSet.
				Where(Function(x) existingIds.Contains(x.TerminTopUID)).
				ToDictionary(Function(x) x.TerminTopUID, Function(x) x)
			Dim entry As TerminTops = Nothing
			For Each top In _changedTops
				' A changed top whose row no longer exists is skipped without an error.
				If existingEntries.TryGetValue(top.TopUID, entry) Then
					entry.ErstelltAm = top.CreatedAt
					entry.ErstelltVon = top.CreatorUID
					entry.Farbe = top.Color
					entry.Kommentar = top.Comment
					entry.Kürzel = top.Shortname
					entry.ParentTopUID = If(top.ParentUID = Guid.Empty,
						New Guid?,
						New Guid?(top.ParentUID))
					entry.Prio = top.Priority
					entry.SortId = top.SortId
					entry.Status = top.State
					entry.TerminUID = top.MeetingUID
					entry.Text = top.Text
					entry.Titel = top.Title
				End If
			Next
		End Sub

		''' <summary>
		''' Diese Methode speichert die gelöschten Tops ab.
		''' </summary>
		''' <param name="context">Datenbank-Kontext, der für die Löschung verwendet
		''' werden soll.</param>
		Public Sub SaveDeletedTops(context As Entities)
			' Ids without a matching row are ignored.
			context.TerminTopsSet.
				RemoveRange(context.TerminTopsSet.
					Where(Function(x) _deletedTops.Contains(x.TerminTopUID)).
					ToList())
		End Sub

		''' <summary>
		''' Diese Methode speichert die neu hinzugefügten Tops ab.
		''' </summary>
		''' <param name="context">Datenbank-Kontext, der für die Änderung genutzt
		''' werden soll.</param>
		Public Sub SaveNewTops(context As Entities)
			Dim newEntries = _newTops.
				Select(Function(x)
					Return New TerminTops() With {
						.ErstelltAm = x.CreatedAt,
						.ErstelltVon = x.CreatorUID,
						.Farbe = x.Color,
						.Kommentar = x.Comment,
						.Kürzel = x.Shortname,
						.ParentTopUID = If(x.ParentUID = Guid.Empty,
							New Guid?,
							New Guid?(x.ParentUID)),
						.Prio = x.Priority,
						.SortId = x.SortId,
						.Status = x.State,
						.TerminTopUID = x.TopUID,
						.TerminUID = x.MeetingUID,
						.Text = x.Text,
						.Titel = x.Title
					}
				End Function)
			' Select is lazy, so the TerminTops objects are created when AddRange enumerates
			' newEntries.
			context.TerminTopsSet.AddRange(newEntries)
		End Sub
	End Class
End Namespace
