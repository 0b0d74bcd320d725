' Applies mail changes, each pairing a mail with its changed properties.
Imports Models.Mails

Namespace Mails
	Public Interface IChangeClient

		Sub TakeOnMailChanges(changedMails As IEnumerable(Of KeyValuePair(Of MailBase, IEnumerable(Of ChangableMailProperty))))

	End Interface
End Namespace
