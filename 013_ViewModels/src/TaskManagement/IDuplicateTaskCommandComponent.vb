' Declares a component that supplies an IDuplicateTaskCommand instance.
Namespace TaskManagement
    Public Interface IDuplicateTaskCommandComponent

        Function GetDuplicateTaskCommand() As IDuplicateTaskCommand

    End Interface
End Namespace
