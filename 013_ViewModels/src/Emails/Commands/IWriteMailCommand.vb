' Starts a mail to a receiver linked to an object by id and type; the second overload also takes
' an untyped argument object.
Namespace Emails.Commands
	Public Interface IWriteMailCommand

		Sub WriteMail(Receiver As String, LinkUID As Guid, LinkTyp As HumanResourcesEnums.MailLinkTypen)

		Sub WriteMail(Receiver As String, LinkUID As Guid, LinkTyp As HumanResourcesEnums.MailLinkTypen, SmartDocxLinkArgs As Object)

	End Interface
End Namespace
