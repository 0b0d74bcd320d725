' Edits a task by id, either plainly or together with the current task ids and a task kind, each
' returning a Boolean.
Imports System.Collections.Generic
Imports HumanResourcesEnums
Imports Models.TaskManagement

Namespace Tasks
    Public Interface IEditTaskCommand
        Function EditTaskNormal(taskUID As Guid) As Boolean
        Function EditTask(taskUID As Guid, currentTasks As IEnumerable(Of Guid), taskType As TaskArten) As Boolean
    End Interface
End Namespace
