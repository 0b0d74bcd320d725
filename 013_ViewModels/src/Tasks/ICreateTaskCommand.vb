' Creates a task from new task data together with the current task ids, and offers asynchronous
' sub-task creation and duplication for a creator employment that returns either a nullable task
' id or the task data.
Imports Models.Tasks
Imports Models.TaskManagement
Imports System.Threading.Tasks

Namespace Tasks
    Public Interface ICreateTaskCommand
        Function CreateTask(data As NewTaskData, currentTasks As IEnumerable(Of Guid)) As Boolean
        Function CreateSubTaskAsync(creatorEmploymentUID As Guid, parentTaskId As Guid) As Task(Of Guid?)
        Function DuplicateTaskAsync(creatorEmploymentUID As Guid, taskId As Guid) As Task(Of Guid?)
        Function DuplicateTaskAnReturnAsync(creatorEmploymentUID As Guid, taskId As Guid) As Task(Of TaskData)

    End Interface
End Namespace
