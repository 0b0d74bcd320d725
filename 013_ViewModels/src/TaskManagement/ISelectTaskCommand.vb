' Selects one task, narrowed by excluded ids, an optional project id, a set of searchable task ids
' and a set of task kinds.
Imports Models.TaskManagement
Imports HumanResourcesEnums

Namespace TaskManagement
    Public Interface ISelectTaskCommand
        Function SelectTask(excludedTaskIds As IEnumerable(Of Guid), projectUID As Guid?, searchableTasks As IEnumerable(Of Guid), kinds As IEnumerable(Of TaskArten)) As TaskData
    End Interface
End Namespace
