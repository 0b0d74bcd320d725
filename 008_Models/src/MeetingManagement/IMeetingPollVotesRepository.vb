' Repository for PollVote. GetOptionVotes takes a set of option ids, so votes for several options
' load in one call.
Namespace MeetingManagement
    Public Interface IMeetingPollVotesRepository

        Sub Add(vote As PollVote)
        Sub Delete(vote As PollVote)
        Sub MarkAsChanged(vote As PollVote)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetVote(id As Guid) As PollVote
        Function GetOptionVotes(optionIds As IEnumerable(Of Guid)) As IEnumerable(Of PollVote)

    End Interface
End Namespace
