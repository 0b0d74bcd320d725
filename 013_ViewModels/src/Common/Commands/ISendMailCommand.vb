' Sends mail from the SenderAddress property to a list of recipients, with an HTML or plain body
' and optional attachments that default to Nothing.
Imports System.Collections.Generic

Namespace Common.Commands
    Public Interface ISendMailCommand

        Property SenderAddress As String

        Sub SendMail([to] As IEnumerable(Of String), body As String, isHtmlMail As Boolean, Optional attachments As IEnumerable(Of String) = Nothing)

    End Interface
End Namespace
