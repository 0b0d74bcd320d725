' Declares a component that supplies an ISelectTaskCommand instance.
Namespace TaskManagement
    Public Interface ISelectTaskCommandComponent
        Function GetSelectTaskCommand() As ISelectTaskCommand
    End Interface
End Namespace
