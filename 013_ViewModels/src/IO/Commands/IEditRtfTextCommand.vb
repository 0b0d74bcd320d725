' Edits text, returning a string array from EditText or one RTF string from EditRtfText; a
' component supplies the command.
Namespace IO.Commands
    Public Interface IEditRtfTextCommand

        Function EditText(text As String) As String()
        Function EditRtfText(text As String) As String

    End Interface

    Public Interface IEditRtfTextCommandComponent
        Function GetEditRtfTextCommand() As IEditRtfTextCommand

    End Interface
End Namespace
