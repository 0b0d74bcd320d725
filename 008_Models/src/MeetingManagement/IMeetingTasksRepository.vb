' Repository for MeetingTask assignments. It has Add and Delete but no MarkAsChanged. Assignments
' are read by id, listed per meeting, or found by task id.
Namespace MeetingManagement
    Public Interface IMeetingTasksRepository

        Sub Add(assignment As MeetingTask)
        Sub Delete(assignment As MeetingTask)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetAssignment(id As Guid) As MeetingTask
        Function GetAssignments(meetingId As Guid) As IEnumerable(Of MeetingTask)
        ''' <summary>
        ''' Returns one MeetingTask for a task id, not a list.
        ''' </summary>
        Function GetTaskAssignment(taskId As Guid) As MeetingTask

    End Interface
End Namespace
