' Declares a sprint picker that receives the current sprint id, or none, and returns a Sprint,
' plus a component that hands out that picker.
Namespace Solrotro
    Public Interface ISelectSprintCommand
        Function SelectSprint(currentSprintId As Guid?) As Models.TaskManagement.Sprint
    End Interface

    Public Interface ISelectSprintCommandComponent
        Function GetSelectSprintCommand() As ISelectSprintCommand
    End Interface
End Namespace
