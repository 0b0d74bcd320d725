' Returns the mails that are currently selected, as a list of mail records.
Imports Models.Mails

Namespace Mails.Commands
	Public Interface IGetSelectedOutlookMailsCommand

		Function GetCurrentSelectedMails() As IList(Of MailBase)

	End Interface
End Namespace
