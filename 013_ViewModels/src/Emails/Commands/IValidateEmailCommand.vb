' Checks whether an email address string is valid, returning a Boolean.
Namespace Emails.Commands
	Public Interface IValidateEmailCommand

		Function IsEmailValid(Email As String) As Boolean

	End Interface
End Namespace
