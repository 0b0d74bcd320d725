' Keeps pending edits to meeting alternatives in memory and overlays them on the stored rows until
' they are written out. Add, Delete and MarkAsChanged only record entries in three sets: new
' objects, changed objects and deleted ids. The read methods merge those sets with rows projected
' from the context, so callers see unsaved edits. SaveChanges with no argument opens its own
' context, stages the pending work, commits it and then empties the sets. The IDataComponent
' overload only stages the work onto a context owned by the caller.
Imports System.Runtime.CompilerServices
Imports Models
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums

Namespace MeetingManagement
<RepositoryComponent> _
Public Class MeetingAlternativesRepository
	Implements IMeetingAlternativesRepository, IDataComponent


	''' <summary>
	''' Each read and each standalone save invokes this factory for a fresh context and disposes it
	''' afterwards; no context is kept between calls.
	''' </summary>
	Private _contextFactory As Func(Of Entities)

	Public Sub New(contextFactory As Func(Of Entities))

		If contextFactory Is Nothing Then
			Throw New ArgumentNullException("contextFactory")
		End If

		_contextFactory = contextFactory

	End Sub

	Private _changedAlternatives As HashSet(Of MeetingAlternative) = New HashSet(Of MeetingAlternative)
	Private _deletedAlternatives As HashSet(Of Guid) = New HashSet(Of Guid)
	Private _newAlternatives As HashSet(Of MeetingAlternative) = New HashSet(Of MeetingAlternative)

	''' <summary>
	''' Adding the same object twice, as the set compares them, leaves a single pending insert.
	''' </summary>
	Public Sub Add(alternative As MeetingAlternative) Implements IMeetingAlternativesRepository.Add

		If alternative IsNot Nothing AndAlso Not _newAlternatives.Contains(alternative) Then
			_newAlternatives.Add(alternative)
		End If

	End Sub

	''' <summary>
	''' Deleting an object still pending insert only discards it, so no row id is queued for
	''' removal. Either way it is dropped from the changed set so it is not also updated.
	''' </summary>
	Public Sub Delete(alternative As MeetingAlternative) Implements IMeetingAlternativesRepository.Delete

		If alternative IsNot Nothing Then

			If _newAlternatives.Contains(alternative) Then
				_newAlternatives.Remove(alternative)
			Else
				_deletedAlternatives.Add(alternative.AlternativeUID)
			End If

			_changedAlternatives.Remove(alternative)

		End If

	End Sub

	Public Sub MarkAsChanged(alternative As MeetingAlternative) Implements IMeetingAlternativesRepository.MarkAsChanged

		If alternative IsNot Nothing AndAlso Not _changedAlternatives.Contains(alternative) Then
			_changedAlternatives.Add(alternative)
		End If

	End Sub

	''' <summary>
	''' Pending new and changed objects win over stored rows. An id marked deleted returns Nothing
	''' without querying the context.
	''' </summary>
	Public Function GetAlternative(id As Guid) As MeetingAlternative Implements IMeetingAlternativesRepository.GetAlternative

		Dim result = (From x In _newAlternatives.Union(_changedAlternatives) Where x.AlternativeUID = id).FirstOrDefault

		If result Is Nothing AndAlso Not _deletedAlternatives.Contains(id) Then

			Using context = _contextFactory.Invoke

				result = GetAlternatives(context).FirstOrDefault(Function(x) x.AlternativeUID = id)

			End Using

		End If

		Return result

	End Function

	''' <summary>
	''' A Nothing list gives an empty array rather than an exception.
	''' </summary>
	Public Function GetMeetingAlternatives(meetingIds As IEnumerable(Of Guid)) As IEnumerable(Of MeetingAlternative) Implements IMeetingAlternativesRepository.GetMeetingAlternatives

		If meetingIds Is Nothing Then

			Return New MeetingAlternative() {}

		Else

			Using context = _contextFactory.Invoke

				context.SetAsReadOnly()

				Dim changedOrDeletedIds = _changedAlternatives.Select(Function(x) x.AlternativeUID).Union(_deletedAlternatives)

				' Stored rows whose id is changed or deleted are left out, so each alternative
				' appears once. For example, if meeting M has stored rows A and B, A is marked
				' changed and B is deleted, the result holds only the in-memory copy of A.
				Dim result = (From x In GetAlternatives(context) Where (Not changedOrDeletedIds.Contains(x.AlternativeUID)) AndAlso meetingIds.Contains(x.MeetingUID)).ToList

				' Changed and new objects are appended only when their id is not deleted and their
				' meeting is among the requested ids.
				Dim filteredNew = (From x In _changedAlternatives.Union(_newAlternatives) Where (Not _deletedAlternatives.Contains(x.AlternativeUID)) AndAlso meetingIds.Contains(x.MeetingUID))

				result.AddRange(filteredNew)

				Return result

			End Using

		End If

	End Function

	''' <summary>
	''' The category is a left join, so a meeting without a category still yields a row with
	''' MeetingColor -1. Vote counts are taken per voting value.
	''' </summary>
	Private Function GetAlternatives(context As Entities) As IQueryable(Of MeetingAlternative)

		Return From x In context.TerminalternativenSet
			   Join meeting In context.TermineSet On x.TerminUID Equals meeting.TerminUID
			   Group Join c In context.KategorienSet On meeting.KategorieUID Equals c.KategorieUID Into categories = Group
			   From meetingCategory In categories.DefaultIfEmpty()
			   Select New MeetingAlternative With {
				.AlternativeUID = x.TerminalternativeUID,
				.Day = x.Datum,
				.MeetingUID = x.TerminUID,
				.MeetingName = meeting.Titel,
				.MeetingColor = If(meetingCategory Is Nothing, -1, meetingCategory.Farbe),
				.Note = x.Notiz,
				.EndDate = x.Endzeit,
				.State = CType(x.Status, TerminAlternativenStatus),
				.VotingsMaybe = (From y In x.TerminVotings Where y.Voting = TerminAlternativeVoting.Vielleicht).Count,
				.VotingsNotOk = (From y In x.TerminVotings Where y.Voting = TerminAlternativeVoting.NichtOk).Count,
				.VotingsOk = (From y In x.TerminVotings Where y.Voting = TerminAlternativeVoting.Ok).Count
				}

	End Function

	Public Sub ClearChanges() Implements IMeetingAlternativesRepository.ClearChanges, IRepository.ClearChanges

		_changedAlternatives.Clear()
		_deletedAlternatives.Clear()
		_newAlternatives.Clear()

	End Sub

	Public Sub SaveChanges() Implements IMeetingAlternativesRepository.SaveChanges, IRepository.SaveChanges

		' If staging or the commit throws, ClearChanges is skipped and the pending sets stay
		' intact for another attempt.
		Using context = _contextFactory.Invoke

			context.Database.Connection.Open()

			SaveChanges(context)

			context.SaveChanges()

			ClearChanges()

		End Using

	End Sub

	''' <summary>
	''' Stages the pending work onto a context shared with other components, without committing it
	''' or clearing the sets; the caller owns both steps.
	''' </summary>
	Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges

		SaveChanges(context.EntitiesContext)

	End Sub

	Public Sub SaveChanges(context As Entities)

		If _changedAlternatives.Count > 0 Then
			SaveChangedAlternatives(context)
		End If

		If _deletedAlternatives.Count > 0 Then
			SaveDeletedAlternatives(context)
		End If

		If _newAlternatives.Count > 0 Then
			SaveNewAlternatives(context)
		End If

	End Sub

	Private Sub SaveChangedAlternatives(context As Entities)

		Dim ids = _changedAlternatives.Select(Function(x) x.AlternativeUID)
		' Only rows that already exist are loaded and updated. A changed alternative with no
		' stored row is skipped without error.
		Dim existing = (From x In context.TerminalternativenSet Where ids.Contains(x.TerminalternativeUID)).ToDictionary(Function(x) x.TerminalternativeUID, Function(x) x)
		Dim result As Terminalternativen = Nothing

		For Each alternative In _changedAlternatives

			If existing.TryGetValue(alternative.AlternativeUID, result) Then

				result.Datum = alternative.Day
				result.TerminUID = alternative.MeetingUID
				result.Notiz = alternative.Note
				result.Status = alternative.State
				result.Endzeit = alternative.EndDate

			End If

		Next

	End Sub

	Private Sub SaveDeletedAlternatives(context As Entities)

		' Votings tied to the deleted ids are removed along with their alternatives, so none are
		' left referring to a removed row.
		context.TerminVotingsSet.RemoveRange((From x In context.TerminVotingsSet Where _deletedAlternatives.Contains(x.AlternativeUID)).ToList)
		context.TerminalternativenSet.RemoveRange((From x In context.TerminalternativenSet Where _deletedAlternatives.Contains(x.TerminalternativeUID)).ToList)

	End Sub

	Private Sub SaveNewAlternatives(context As Entities)

		' An alternative whose id is Guid.Empty gets a newly generated id. Any other id is kept as
		' given.
		Dim data = From x In _newAlternatives Select New Terminalternativen With {
												 .Datum = x.Day,
												 .TerminalternativeUID = If(x.AlternativeUID = Guid.Empty, Guid.NewGuid, x.AlternativeUID),
												 .TerminUID = x.MeetingUID,
												 .Notiz = x.Note,
												 .Endzeit = x.EndDate,
												 .Status = x.State
												 }

		context.TerminalternativenSet.AddRange(data)

	End Sub

End Class
End Namespace
