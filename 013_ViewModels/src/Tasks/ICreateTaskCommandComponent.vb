' Declares a component building an ICreateTaskCommand, optionally from a given flat task data
' component system.
Imports Models.TaskManagement

Namespace Tasks
    Public Interface ICreateTaskCommandComponent

        Function GetCreateTaskCommand(Optional dataComponents As IFlatTaskDataComponentSystem = Nothing) As ICreateTaskCommand

    End Interface
End Namespace
