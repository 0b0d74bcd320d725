' Creates a task for a given day with an optional context id, or edits an existing task by id.
Imports HumanResourcesEnums

Namespace Tasks
    Public Interface IEditMyDayTaskCommand
        Function CreateTask(day As Date, Optional ContextId As Guid? = Nothing) As Boolean
        Function EditTask(id As Guid) As Boolean
    End Interface
End Namespace
