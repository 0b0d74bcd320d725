' Tracks pending inserts, edits and deletions of sprint participants in memory and writes them to
' an Entity Framework context in one batch. Add, MarkAsChanged and Delete only update three
' pending sets, and nothing reaches the database until SaveChanges. SaveChanges creates a context
' from the factory, copies the pending changed, deleted and new entries into it, commits, and then
' empties the sets. The GetParticipants overloads read the stored rows and overlay the pending
' entries, so callers see edits that are not yet saved.
Imports System.Data.Entity
Imports Models.TaskManagement
Imports Source = Lorvator.DataModels.HumanResources

Namespace TaskManagement
Partial Public Class SprintParticipantRepository
	Implements ISprintParticipantsRepository

	''' <summary>
	''' Creates a new context for each save or read, and each context is disposed at the end of the
	''' call that created it.
	''' </summary>
	Private _contextFactory As Func(Of Source.Entities)
	Private _newParticipants As New HashSet(Of SprintParticipant)
	Private _changedParticipants As New HashSet(Of SprintParticipant)
	''' <summary>
	''' Deletions are held by ParticipantUID only, because the stored row is looked up by that key
	''' at save time.
	''' </summary>
	Private _deletedParticipants As New HashSet(Of Guid)

	Public Sub New(contextFactory As Func(Of Source.Entities))
		If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
		_contextFactory = contextFactory
	End Sub

	Public Sub Add(participant As SprintParticipant) Implements ISprintParticipantsRepository.Add
		If participant IsNot Nothing AndAlso Not _newParticipants.Contains(participant) Then _newParticipants.Add(participant)
	End Sub

	''' <summary>
	''' A participant that was only added is dropped from the new set, so neither an insert nor a
	''' delete happens. Otherwise its UID is queued for deletion, and any pending edit is discarded
	''' so it is not written to a row that is about to be removed.
	''' </summary>
	Public Sub Delete(participant As SprintParticipant) Implements ISprintParticipantsRepository.Delete
		If participant IsNot Nothing Then
			If _newParticipants.Contains(participant) Then
				_newParticipants.Remove(participant)
			Else
				_deletedParticipants.Add(participant.ParticipantUID)
				If _changedParticipants.Contains(participant) Then _changedParticipants.Remove(participant)
			End If
		End If
	End Sub

	''' <summary>
	''' New entries are skipped because the insert already copies their current values.
	''' </summary>
	Public Sub MarkAsChanged(participant As SprintParticipant) Implements ISprintParticipantsRepository.MarkAsChanged
		If participant IsNot Nothing AndAlso Not _newParticipants.Contains(participant) AndAlso Not _changedParticipants.Contains(participant) Then _changedParticipants.Add(participant)
	End Sub

	Public Sub ClearChanges() Implements ISprintParticipantsRepository.ClearChanges
		_newParticipants.Clear()
		_changedParticipants.Clear()
		_deletedParticipants.Clear()
	End Sub

	''' <summary>
	''' The pending sets are cleared only after context.SaveChanges returns, so if the commit
	''' throws, the work stays pending.
	''' </summary>
	Public Sub SaveChanges() Implements ISprintParticipantsRepository.SaveChanges
		Using context = _contextFactory.Invoke
			context.Database.Connection.Open()

			SaveChanges(context)

			context.SaveChanges()

			ClearChanges()
		End Using
	End Sub

	''' <summary>
	''' Stages the pending work into a context supplied by the caller without committing or clearing
	''' it, so the caller decides when to commit and must call ClearChanges afterwards.
	''' </summary>
	Public Sub SaveChanges(context As Source.Entities)
		If _changedParticipants.Count > 0 Then SaveChangedParticipants(context)
		If _deletedParticipants.Count > 0 Then SaveDeletedParticipants(context)
		If _newParticipants.Count > 0 Then SaveNewParticipants(context)
	End Sub

	Private Sub SaveChangedParticipants(context As Source.Entities)
		' Loads and indexes by UID only the stored rows that were edited. An edited participant
		' with no stored row is skipped silently, and TeilnehmerUID itself is never rewritten.
		Dim changedUIDs = _changedParticipants.Select(Function(s) s.ParticipantUID)
		Dim participants = (From s In context.SprintteilnehmerSet Where changedUIDs.Contains(s.TeilnehmerUID)).ToDictionary(Function(s) s.TeilnehmerUID, Function(s) s)

		Dim participant As Source.Sprintteilnehmer = Nothing
		For Each changedParticipant In _changedParticipants
			If participants.TryGetValue(changedParticipant.ParticipantUID, participant) Then
				With participant
					.BeschäftigungUID = changedParticipant.EmploymentUID
					.Funktion = changedParticipant.Function
					.SortId = changedParticipant.SortId
					.SprintUID = changedParticipant.SprintUID
					.Typ = changedParticipant.Typ
				End With
			End If
		Next
	End Sub

	Private Sub SaveNewParticipants(context As Source.Entities)
		context.SprintteilnehmerSet.AddRange(_newParticipants.Select(Function(x) New Source.Sprintteilnehmer With {
			.BeschäftigungUID = x.EmploymentUID,
			.Funktion = x.Function,
			.SortId = x.SortId,
			.SprintUID = x.SprintUID,
			.TeilnehmerUID = x.ParticipantUID,
			.Typ = x.Typ
		}))
	End Sub

	Private Sub SaveDeletedParticipants(context As Source.Entities)
		' The rows are selected inside the same context, so RemoveRange receives entities that
		' context tracks.
		context.SprintteilnehmerSet.RemoveRange(From s In context.SprintteilnehmerSet Where _deletedParticipants.Contains(s.TeilnehmerUID))
	End Sub

	Public Function GetParticipants(sprintId As Guid) As IEnumerable(Of SprintParticipant) Implements ISprintParticipantsRepository.GetParticipants
		Using context = _contextFactory.Invoke
			context.SetAsReadOnly()
			context.Database.Connection.Open()

			' New entries come first, then edited ones, then stored rows whose UID has no pending
			' edit, so an edited participant appears once, with its unsaved values.
			Dim result = _newParticipants.Where(Function(s) Not _deletedParticipants.Contains(s.ParticipantUID)).ToList
			result.AddRange(_changedParticipants)

			Dim changedUIDs = _changedParticipants.Select(Function(x) x.ParticipantUID).ToList
			Dim changes = GetParticipants(context).Where(Function(s) Not changedUIDs.Contains(s.ParticipantUID) AndAlso s.SprintUID = sprintId).ToList
			result.AddRange(changes)

			' Filters on the in-memory values. For example, a participant edited from sprint A to
			' sprint B is excluded from the stored rows by UID, and its edited copy fails the
			' sprint A filter, so a query for A no longer lists it.
			Return result.Where(Function(s) s.SprintUID = sprintId).ToList
		End Using
	End Function

	Public Function GetParticipants(sprintIds As IEnumerable(Of Guid)) As IEnumerable(Of SprintParticipant) Implements ISprintParticipantsRepository.GetParticipants
		Using context = _contextFactory.Invoke
			context.SetAsReadOnly()
			context.Database.Connection.Open()

			Dim result = _newParticipants.Where(Function(s) Not _deletedParticipants.Contains(s.ParticipantUID)).ToList
			result.AddRange(_changedParticipants)

			Dim changedUIDs = _changedParticipants.Select(Function(x) x.ParticipantUID).ToList
			' The filter is applied to the IQueryable, so it becomes part of the database query.
			Dim changes = GetParticipants(context).Where(Function(s) Not changedUIDs.Contains(s.ParticipantUID) AndAlso sprintIds.Contains(s.SprintUID)).ToList
			result.AddRange(changes)

			Return result.Where(Function(s) sprintIds.Contains(s.SprintUID)).ToList
		End Using
	End Function

	''' <summary>
	''' Returns a query that has not run yet. It projects stored rows into the model, takes the name
	''' and small photo through the employment's related records, and casts the stored type to the
	''' enum.
	''' </summary>
	Private Function GetParticipants(context As Source.Entities) As IQueryable(Of SprintParticipant)
		Return From s In context.SprintteilnehmerSet
			   Select New SprintParticipant With {
				   .ParticipantUID = s.TeilnehmerUID,
				   .SprintUID = s.SprintUID,
				   .EmploymentUID = s.BeschäftigungUID,
				   .EmploymentName = s.ADR_Beschäftigungen.ADR.Rufname,
				   .EmploymentImage = s.ADR_Beschäftigungen.ADR.ADR_Fotos.FotoKlein,
				   .Function = s.Funktion,
				   .SortId = s.SortId,
				   .Typ = CType(s.Typ, HumanResourcesEnums.SprintTeilnehmerTypen)
			   }
	End Function

End Class
End Namespace
