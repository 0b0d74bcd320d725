' A data component that exposes only the poll votes repository.
Namespace MeetingManagement
    Public Interface IMeetingPollVotesDataComponent

        ReadOnly Property MeetingPollVotes() As IMeetingPollVotesRepository

    End Interface
End Namespace
