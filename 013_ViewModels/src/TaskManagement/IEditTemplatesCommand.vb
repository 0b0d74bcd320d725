' Declares a command for editing templates that returns a Boolean result.
Namespace TaskManagement
    Public Interface IEditTemplatesCommand
        Function EditTemplates() As Boolean
    End Interface
End Namespace
