Imports Models
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums

Namespace MeetingManagement
''' <summary>
''' The votes of the employments on the alternatives of a meeting (TerminVotings).
''' </summary>
<RepositoryComponent>
Public Class AlternativesVotingsRepository
	Implements IAlternativeVotingsRepository, IDataComponent

	''' <summary>
	''' Each read or save invokes the factory for a new context and disposes it afterwards.
	''' </summary>
	Private ReadOnly _contextFactory As Func(Of Entities)
	''' <summary>
	''' The three sets hold unsaved edits. MarkAsChanged never adds a new vote to the changed set,
	''' and Delete takes a vote out of both object sets. A duplicate Add or MarkAsChanged is
	''' ignored, going by the set's equality.
	''' </summary>
	Private ReadOnly _changedVotings As New HashSet(Of AlternativeVoting)
	''' <summary>
	''' Only ids are kept for deletes, because removing the stored rows needs nothing else.
	''' </summary>
	Private ReadOnly _deletedVotings As New HashSet(Of Guid)
	Private ReadOnly _newVotings As New HashSet(Of AlternativeVoting)

	Public Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
		_contextFactory = contextFactory
	End Sub

	Public Sub Add(voting As AlternativeVoting) Implements IAlternativeVotingsRepository.Add
		' A null vote is ignored.
		If voting IsNot Nothing Then _newVotings.Add(voting)
	End Sub

	''' <summary>
	''' A vote that was never saved is dropped; a stored one is deleted by its id.
	''' </summary>
	Public Sub Delete(voting As AlternativeVoting) Implements IAlternativeVotingsRepository.Delete
		If voting Is Nothing Then Return
		' Remove returns False when the vote was not new, so only stored votes get their id queued
		' for deletion, and a new vote is simply forgotten.
		If Not _newVotings.Remove(voting) Then _deletedVotings.Add(voting.VotingUID)
		_changedVotings.Remove(voting)
	End Sub

	Public Sub MarkAsChanged(voting As AlternativeVoting) Implements IAlternativeVotingsRepository.MarkAsChanged
		' A new vote is not marked as changed, because it is inserted with its current values
		' anyway.
		If voting IsNot Nothing AndAlso Not _newVotings.Contains(voting) Then _changedVotings.Add(voting)
	End Sub

	Public Function GetVoting(id As Guid) As AlternativeVoting Implements IAlternativeVotingsRepository.GetVoting
		' Pending votes are checked first. An id queued for deletion returns Nothing without a
		' query.
		Dim result = _newVotings.Union(_changedVotings).FirstOrDefault(Function(x) x.VotingUID = id)
		If result Is Nothing AndAlso Not _deletedVotings.Contains(id) Then
			Using context = _contextFactory.Invoke
				result = GetVotings(context).FirstOrDefault(Function(x) x.VotingUID = id)
			End Using
		End If
		Return result
	End Function

	''' <summary>
	''' The stored votes of the alternatives, with the unsaved edits in place of their rows.
	''' </summary>
	Public Function GetAlternativeVotings(alternativeIds As IEnumerable(Of Guid)) As IEnumerable(Of AlternativeVoting) Implements IAlternativeVotingsRepository.GetAlternativeVotings
		If alternativeIds Is Nothing Then Return New AlternativeVoting() {}
		Dim ids = alternativeIds.ToList()
		Using context = _contextFactory.Invoke
			context.SetAsReadOnly()
			' Changed and deleted ids are left out of the database result. Changed votes come back
			' from memory on the line after next, so none appears twice.
			Dim pending = _changedVotings.Select(Function(x) x.VotingUID).Union(_deletedVotings).ToList()
			Dim result = GetVotings(context).Where(Function(x) ids.Contains(x.AlternativeUID) AndAlso Not pending.Contains(x.VotingUID)).ToList()
			' Changed and new votes are filtered in memory by alternative id only.
			result.AddRange(_changedVotings.Union(_newVotings).Where(Function(x) ids.Contains(x.AlternativeUID)))
			Return result
		End Using
	End Function

	''' <summary>
	''' This returns a query rather than a list, so the callers' filters run in the database inside
	''' their own context.
	''' </summary>
	Private Function GetVotings(context As Entities) As IQueryable(Of AlternativeVoting)
		Return From x In context.TerminVotingsSet
			   Let employee = x.ADR_Beschäftigungen.ADR
			   Select New AlternativeVoting With {
				.VotingUID = x.VotingUID,
				.AlternativeUID = x.AlternativeUID,
				.EmploymentUID = x.BeschäftigungUID,
				.Voting = CType(x.Voting, TerminAlternativeVoting),
				.Note = x.Notiz,
				.EmployeeNickname = employee.Rufname,
				.EmployeeFoto = employee.ADR_Fotos.FotoKlein}
	End Function

	''' <summary>
	''' Drops all unsaved edits without touching the database.
	''' </summary>
	Public Sub ClearChanges() Implements IAlternativeVotingsRepository.ClearChanges, IRepository.ClearChanges
		_changedVotings.Clear()
		_deletedVotings.Clear()
		_newVotings.Clear()
	End Sub

	Public Sub SaveChanges() Implements IAlternativeVotingsRepository.SaveChanges, IRepository.SaveChanges
		Using context = _contextFactory.Invoke
			' The pending sets are cleared only after context.SaveChanges succeeds, so the edits
			' are kept if saving throws.
			SaveChanges(context)
			context.SaveChanges()
			ClearChanges()
		End Using
	End Sub

	''' <summary>
	''' Stages the edits in a shared context. The pending sets are not cleared here.
	''' </summary>
	Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
		SaveChanges(context.EntitiesContext)
	End Sub

	''' <summary>
	''' Stages the pending changes in the caller's context, which the caller saves.
	''' </summary>
	Public Sub SaveChanges(context As Entities)
		Dim changedIds = _changedVotings.Select(Function(x) x.VotingUID).ToList()
		' One query loads every changed row. A changed vote whose row no longer exists is skipped
		' without an error.
		Dim stored = context.TerminVotingsSet.Where(Function(x) changedIds.Contains(x.VotingUID)).ToDictionary(Function(x) x.VotingUID)
		Dim row As TerminVotings = Nothing
		For Each voting In _changedVotings
			If stored.TryGetValue(voting.VotingUID, row) Then
				row.AlternativeUID = voting.AlternativeUID
				row.BeschäftigungUID = voting.EmploymentUID
				row.Voting = voting.Voting
				row.Notiz = voting.Note
			End If
		Next
		' With no deletes, the query is skipped.
		If _deletedVotings.Count > 0 Then context.TerminVotingsSet.RemoveRange(context.TerminVotingsSet.Where(Function(x) _deletedVotings.Contains(x.VotingUID)).ToList())
		For Each voting In _newVotings
			' An empty id is replaced before the insert and written back to the model, so the
			' caller keeps the saved key.
			If voting.VotingUID = Guid.Empty Then voting.VotingUID = Guid.NewGuid()
			context.TerminVotingsSet.Add(New TerminVotings With {.VotingUID = voting.VotingUID, .AlternativeUID = voting.AlternativeUID,
				.BeschäftigungUID = voting.EmploymentUID, .Voting = voting.Voting, .Notiz = voting.Note})
		Next
	End Sub

End Class
End Namespace
