' Edits the mail servers and returns a Boolean result.
Namespace Mails.Commands
	Public Interface IEditMailServerCommand

		Function EditServers() As Boolean

	End Interface
End Namespace
