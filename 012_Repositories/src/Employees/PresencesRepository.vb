' Buffers additions, edits and deletions of presences in memory and writes them to the database
' through an Entity Framework context. Add, MarkAsChanged and Delete only record presences in
' three pending sets. Reads go through GetPresences, which joins each stored row with its state
' and state icon, and GetPresence checks the pending sets first. SaveChanges applies changed, then
' deleted, then new entries, saves the context and only then clears the pending sets, so they are
' kept if the save throws.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Employees
Imports ViewModels.Employees.DataAccess

Namespace Employees

	Partial Public Class PresencesRepository : Implements IPresencesRepository

#Region "Constructors"

		''' <summary>
		''' The factory is called once per read or save, and each context is disposed when its Using
		''' block ends.
		''' </summary>
		Public Sub New(contextFactory As Func(Of Entities))
			Me._contextFactory = contextFactory
		End Sub

#End Region

#Region "Fields"

		Private _changedPresences As New HashSet(Of Presence)
		''' <summary>
		''' Deletions are kept by id only, because stored rows are removed by key.
		''' </summary>
		Private _deletedPresences As New HashSet(Of Guid)
		Private _newPresences As New HashSet(Of Presence)

		Private _contextFactory As Func(Of Entities)

#End Region

#Region "Methods"

		Public Sub Add(presence As Presence) Implements IPresencesRepository.Add
			If presence IsNot Nothing Then
				If Not Me._newPresences.Contains(presence) Then
					Me._newPresences.Add(presence)
				End If
			End If
		End Sub

		Public Sub Delete(presence As Presence) Implements IPresencesRepository.Delete
			If presence IsNot Nothing Then
				' A presence that was only added and never saved is just dropped from the new set,
				' so nothing reaches the database for it.
				If Me._newPresences.Contains(presence) Then
					Me._newPresences.Remove(presence)
				Else
					Me._deletedPresences.Add(presence.PresenceUID)
				End If

				' Removing it from the changed set stops a deleted presence from also being
				' updated in the same save.
				Me._changedPresences.Remove(presence)
			End If
		End Sub

		Public Sub MarkAsChanged(presence As Presence) Implements IPresencesRepository.MarkAsChanged
			If presence IsNot Nothing Then
				If Not Me._changedPresences.Contains(presence) Then
					Me._changedPresences.Add(presence)
				End If
			End If
		End Sub

		Public Function GetCurrentPresence(employmentId As Guid) As Presence Implements IPresencesRepository.GetCurrentPresence
			Dim currentTime As Date = Date.Now
			Using context As Entities = Me._contextFactory()
				' A presence is current if it started at or before now and either has no end or
				' ends at or after now; the latest start wins. Example: given an open one from
				' 8:00 and another from 10:00 to 12:00, at 11:00 the 10:00 one is returned.
				Return _
					GetPresences(context).
					Where(Function(x) x.EmploymentUID = employmentId AndAlso x.StartTime <= currentTime AndAlso (x.EndTime Is Nothing OrElse x.EndTime >= currentTime)).
					OrderByDescending(Function(x) x.StartTime).
					FirstOrDefault()
			End Using
		End Function

		Public Function GetPresence(id As Guid) As Presence Implements IPresencesRepository.GetPresence
			' Pending edits and additions take precedence over the stored row with the same id.
			Dim presence As Presence = (From item In Me._changedPresences.Union(Me._newPresences) Where item.PresenceUID = id).FirstOrDefault()
			If presence Is Nothing Then
				Using context As Entities = Me._contextFactory()
					presence = GetPresences(context).FirstOrDefault(Function(x) x.PresenceUID = id)
				End Using
			End If
			Return presence
		End Function

		Public Sub ClearChanges() Implements IPresencesRepository.ClearChanges
			Me._changedPresences.Clear()
			Me._deletedPresences.Clear()
			Me._newPresences.Clear()
		End Sub

		Public Sub SaveChanges() Implements IPresencesRepository.SaveChanges
			Using context As Entities = Me._contextFactory()
				context.Database.Connection.Open()
				Me.SaveChanges(context)
				context.SaveChanges()

				Me.ClearChanges()
			End Using
		End Sub

		''' <summary>
		''' Applies pending changes to a caller's context without saving or clearing, so the caller
		''' must call context.SaveChanges and then ClearChanges.
		''' </summary>
		Public Sub SaveChanges(context As Entities)
			If Me._changedPresences.Count > 0 Then Me.SaveChangedPresences(context)
			If Me._deletedPresences.Count > 0 Then Me.SaveDeletedPresences(context)
			If Me._newPresences.Count > 0 Then Me.SaveNewPresences(context)
		End Sub

		''' <summary>
		''' The stored presences with the name, short name and icon of their state.
		''' </summary>
		Private Shared Function GetPresences(context As Entities) As IQueryable(Of Presence)
			' The group join with DefaultIfEmpty acts as a left join, so presences without a
			' matching state still appear, with empty state fields.
			Return From x In context.ADR_PräsenzenSet
			       Group Join state In context.StatuswerteSet On x.StatusUID Equals state.StatusUID Into states = Group
			       From state In states.DefaultIfEmpty()
			       Select New Presence With {
				       .EmploymentUID = x.BeschäftigungUID,
				       .EndTime = x.Bis,
				       .Note = x.Notiz,
				       .PlannedEnd = x.GeplantesEnde,
				       .PresenceUID = x.PräsenzUID,
				       .StartTime = x.Von,
				       .StateUID = x.StatusUID,
				       .StateIcon = context.SymboleSet.Where(Function(symbol) symbol.SymbolUID = state.SymbolUID).Select(Function(symbol) symbol.SymbolKlein).FirstOrDefault(),
				       .StateName = state.Bezeichnung,
				       .StateShortname = state.Kürzel}
		End Function

		Private Sub SaveChangedPresences(context As Entities)
			Dim ids As IEnumerable(Of Guid) = Me._changedPresences.Select(Function(x) x.PresenceUID)
			' Loads only the stored rows for changed ids; a changed presence with no stored row is
			' skipped below.
			Dim uids As Dictionary(Of Guid, ADR_Präsenzen) = (From x In context.ADR_PräsenzenSet Where ids.Contains(x.PräsenzUID)).ToDictionary(Function(x) x.PräsenzUID, Function(x) x)

			Dim value As ADR_Präsenzen = Nothing
			For Each presence As Presence In Me._changedPresences
				If uids.TryGetValue(presence.PresenceUID, value) Then
					value.BeschäftigungUID = presence.EmploymentUID
					value.Bis = presence.EndTime
					value.GeplantesEnde = presence.PlannedEnd
					value.Notiz = presence.Note
					value.PräsenzUID = presence.PresenceUID
					value.StatusUID = presence.StateUID
					value.Von = presence.StartTime
				End If
			Next
		End Sub

		Private Sub SaveDeletedPresences(context As Entities)
			' ToList materialises the matching rows before RemoveRange marks them as deleted.
			context.ADR_PräsenzenSet.RemoveRange((From x In context.ADR_PräsenzenSet Where Me._deletedPresences.Contains(x.PräsenzUID)).ToList())
		End Sub

		Private Sub SaveNewPresences(context As Entities)
			' The Select is lazy and is enumerated once by AddRange; an empty StateUID is replaced
			' by a new Guid.
			Dim appointments As IEnumerable(Of ADR_Präsenzen) = Me._newPresences.Select(Function(x) New ADR_Präsenzen() With {
				.BeschäftigungUID = x.EmploymentUID,
				.Bis = x.EndTime,
				.GeplantesEnde = x.PlannedEnd,
				.Notiz = x.Note,
				.PräsenzUID = x.PresenceUID,
				.StatusUID = If(x.StateUID = Guid.Empty, Guid.NewGuid(), x.StateUID),
				.Von = x.StartTime
			})
			context.ADR_PräsenzenSet.AddRange(appointments)
		End Sub

#End Region

	End Class

End Namespace
