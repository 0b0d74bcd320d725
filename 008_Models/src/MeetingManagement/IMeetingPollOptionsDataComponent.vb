' A data component that exposes only the poll options repository.
Namespace MeetingManagement
    Public Interface IMeetingPollOptionsDataComponent

        ReadOnly Property MeetingPollOptions() As IMeetingPollOptionsRepository

    End Interface
End Namespace
