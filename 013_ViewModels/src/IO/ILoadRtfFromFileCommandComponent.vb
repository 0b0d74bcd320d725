' Loads RTF text from a file, with or without a path given; a component interface supplies the
' command.
Namespace IO
    Public Interface ILoadRtfFromFileCommand
        Function GetRtfFromFile() As String
        Function GetRtfFromFile(path As String) As String

    End Interface

    Public Interface ILoadRtfFromFileCommandComponent

        Function GetLoadRtfFromFileCommand() As ILoadRtfFromFileCommand

    End Interface
End Namespace
