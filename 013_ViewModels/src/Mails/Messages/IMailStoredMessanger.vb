' Raises MailStored with the sender and the mail that was stored.
Imports Models.Mails

Namespace Mails.Messages
	Public Interface IMailStoredMessanger


		Event MailStored(sender As Object, mail As MailBase)

	End Interface
End Namespace
