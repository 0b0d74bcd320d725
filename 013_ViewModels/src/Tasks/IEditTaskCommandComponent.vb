' Declares a component building an IEditTaskCommand, optionally from a given flat task data
' component system.
Imports Models.TaskManagement

Namespace Tasks
    Public Interface IEditTaskCommandComponent

        Function GetEditTaskCommand(Optional dataComponents As IFlatTaskDataComponentSystem = Nothing) As IEditTaskCommand

    End Interface
End Namespace
