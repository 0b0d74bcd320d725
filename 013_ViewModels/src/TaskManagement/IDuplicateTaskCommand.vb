' Duplicates a task on behalf of a creator employment, returning either its task data or a Guid.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface IDuplicateTaskCommand

        Function DuplicateTaskAndReturnTask(creatorEmploymentId As Guid, taskId As Guid) As TaskData

        Function DuplicateTask(creatorEmploymentId As Guid, taskId As Guid) As Guid

    End Interface
End Namespace
