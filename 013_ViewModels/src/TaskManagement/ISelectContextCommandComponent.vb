' Declares a component that supplies an ISelectContextCommand instance.
Namespace TaskManagement
    Public Interface ISelectContextCommandComponent
        Function GetSelectContextCommand() As ISelectContextCommand
    End Interface
End Namespace
