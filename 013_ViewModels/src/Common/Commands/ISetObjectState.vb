' Sets a task's state from its id and an AufgabenStatusInternals value.
Namespace Common.Commands
    Public Interface ISetObjectState

        Sub SetTaskState(taskId As Guid, state As HumanResourcesEnums.AufgabenStatusInternals)

    End Interface
End Namespace
