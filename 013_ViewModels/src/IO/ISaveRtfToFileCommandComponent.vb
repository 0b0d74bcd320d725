' Saves RTF text to a file, either with no target given or under a file name in a template folder,
' reporting success; a component supplies the command.
Imports Models.Common

Namespace IO
    Public Interface ISaveRtfToFileCommand
        Sub SaveRtfToFile(text As String)
        Function SaveRtfToFile(text As String, fileName As String, folder As RtfTemplatePath) As Boolean

    End Interface

    Public Interface ISaveRtfToFileCommandComponent

        Function GetSaveRtfToFileCommand() As ISaveRtfToFileCommand

    End Interface
End Namespace
