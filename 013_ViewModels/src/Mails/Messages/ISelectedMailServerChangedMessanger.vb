' Raises an event with the sender and the server when the selected mail server changes.
Imports Models.Mails

Namespace Mails.Messages
	Public Interface ISelectedMailServerChangedMessanger


		Event SelectedMailServerChanged(sender As Object, server As MailServer)

	End Interface
End Namespace
