' A data component that exposes only the meeting polls repository.
Namespace MeetingManagement
    Public Interface IMeetingPollsDataComponent

        ReadOnly Property MeetingPolls() As IMeetingPollsRepository

    End Interface
End Namespace
