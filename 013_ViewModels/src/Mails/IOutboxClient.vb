Imports Models.Documents.IO
Imports Models.Mails

Namespace Mails

	''' <summary>
	''' Provides access to outbox functions
	''' </summary>
	Public Interface IOutboxClient

		''' <summary>
		''' Sends <paramref name="mail"/> through <paramref name="server"/>
		''' </summary>
		''' <param name="mail">The attachments have to be stored at &lt;ObjekttypVerzeichnis&gt;\OutboxMails\Attachments\</param>
		Function SendMail(mail As MailBase, server As MailServer, Optional attachments As IEnumerable(Of IFile) = Nothing) As Boolean

	End Interface
End Namespace
