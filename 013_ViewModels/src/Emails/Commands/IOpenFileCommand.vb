' Picks a file under extension filters and returns its path.
Namespace Emails.Commands
	Public Interface IOpenFileCommand

		Function OpenFile(ExtensionFilter As IEnumerable(Of String)) As String

	End Interface
End Namespace
