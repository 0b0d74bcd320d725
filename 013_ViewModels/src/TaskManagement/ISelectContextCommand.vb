' Declares a parameterless command that returns one task context to its caller.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface ISelectContextCommand
        Function GetContext() As TaskContext
    End Interface
End Namespace
