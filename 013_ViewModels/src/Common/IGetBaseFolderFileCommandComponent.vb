' Exposes the base folder file command to components that need it.
Namespace Common
    Public Interface IGetBaseFolderFileCommandComponent

        Function GetGetBaseFolderFileCommand() As IGetBaseFolderFileCommand

    End Interface
End Namespace
