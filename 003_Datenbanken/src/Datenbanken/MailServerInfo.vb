' Holds the connection settings for a mail server as public fields with no behaviour, so any
' caller may read or change them directly.
Namespace Datenbanken
    ''' <summary>
    ''' Infos über den Mailserver
    ''' </summary>
    Public Class MailServerInfo
        Public Server As String
        Public Port As Integer
        Public UserName As String
        Public Password As String
        Public SmtpUseSSL As Boolean
        Public StartTLS As Boolean
        Public SenderMailAddress As String
    End Class

End Namespace
