' Maps an integer base folder id to a local path string.
Namespace Common.Commands
    Public Interface IGetLocalBaseFolderPathCommand

        Function GetLocalPath(baseFolderId As Integer) As String

    End Interface
End Namespace
