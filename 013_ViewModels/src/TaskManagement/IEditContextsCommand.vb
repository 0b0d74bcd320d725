' Declares a command for editing contexts that returns a Boolean result.
Namespace TaskManagement
    Public Interface IEditContextsCommand
        Function EditContexts() As Boolean
    End Interface
End Namespace
