' Hands out tag, folder and context commands, where the folder command is an
' ISelectProjectCommand.
Namespace TaskManagement
    Public Interface ITaskCommandsFactory
        Function GetSelectTaskTagsCommand() As ITagsCommand

        Function GetSelectFolderCommand() As ISelectProjectCommand

        Function GetSelectContextCommand() As ISelectContextCommand

    End Interface
End Namespace
