' A data component that exposes only the meeting tasks repository.
Namespace MeetingManagement
    Public Interface IMeetingTasksDataComponent

        ReadOnly Property MeetingTasks() As IMeetingTasksRepository

    End Interface
End Namespace
