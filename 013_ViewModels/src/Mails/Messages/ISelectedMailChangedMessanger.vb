' Raises an event with the sender and the mail when the selected mail changes.
Imports Models.Mails

Namespace Mails.Messages
	Public Interface ISelectedMailChangedMessanger

		Event SelectedMailChanged(sender As Object, mail As Mail)

	End Interface
End Namespace
