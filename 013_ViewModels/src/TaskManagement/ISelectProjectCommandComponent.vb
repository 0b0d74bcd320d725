' Declares a component that supplies an ISelectProjectCommand instance.
Namespace TaskManagement
    Public Interface ISelectProjectCommandComponent
        Function GetSelectProjectCommand() As ISelectProjectCommand
    End Interface
End Namespace
