' Names the kinds of mail server box; Inbox is its only value.
Imports Models.Mails

Namespace Mails.List

	Public Enum MailServerBoxTypes
		Inbox
	End Enum

End namespace
