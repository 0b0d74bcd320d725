' A data component that exposes only the meeting list repository.
Namespace MeetingManagement
    Public Interface IMeetingListDataComponent

        ReadOnly Property MeetingList() As IMeetingListRepository

    End Interface
End Namespace
