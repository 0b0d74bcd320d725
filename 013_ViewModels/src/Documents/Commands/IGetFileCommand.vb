' Asks for one file path or several, returned as strings.
Namespace Documents.Commands
	Public Interface IGetFileCommand

		Function GetFile() As String

        Function GetFiles() As IEnumerable(Of String)

	End Interface
End Namespace
