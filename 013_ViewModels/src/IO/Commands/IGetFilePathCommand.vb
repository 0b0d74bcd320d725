' Asks for a save path, an open path or a folder path, with optional filter strings for saving and
' opening.
Namespace IO.Commands
    Public Interface IGetFilePathCommand
        Function GetSaveFilePath() As String
        Function GetSaveFilePath(filter As String) As String
        Function GetOpenFilePath() As String
        Function GetOpenFilePath(filter As String) As String
        Function GetFolderPath() As String

    End Interface

End Namespace
