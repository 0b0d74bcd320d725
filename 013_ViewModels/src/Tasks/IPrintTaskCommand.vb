' Declares a command that prints the task with the given id.
Namespace Tasks
    Public Interface IPrintTaskCommand
        Sub Print(taskUID As Guid)
    End Interface
End Namespace
