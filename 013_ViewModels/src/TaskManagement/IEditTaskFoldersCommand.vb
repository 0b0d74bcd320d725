' Declares a command for editing task folders that returns a Boolean.
Namespace TaskManagement
    Public Interface IEditTaskFoldersCommand
        Function EditFolders() As Boolean
    End Interface
End Namespace
