' Plain public fields holding one mail server's connection and sender settings, with no
' validation.
Option Strict On
Option Explicit On
Public Class MailServerInfo
    Public Server As String
    Public Port As Int32
    Public UserName As String
    Public Password As String
    Public UseSSL As Boolean
    Public SenderMailAddress As String

End Class
