' Converts an RTF string into plain text and returns it as a String.
Namespace Common.Commands
    Public Interface IRTFToTextCommand

        Function RtfToText(ByVal RtfText As String) As String

    End Interface
End Namespace
