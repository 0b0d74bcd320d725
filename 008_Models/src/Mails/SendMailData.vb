' Carries the attachments and receiver addresses used for sending a mail.
Imports Models.Documents.IO

Namespace Mails
    Public Class SendMailData
        Public Property Attachments As IEnumerable(Of IFile)
        Public Property Receivers As IEnumerable(Of String)

    End Class
End Namespace
