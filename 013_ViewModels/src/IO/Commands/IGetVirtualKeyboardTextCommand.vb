' Gets text from a virtual keyboard, starting from the current text.
Namespace IO.Commands
	Public Interface IGetVirtualKeyboardTextCommand

		Function GetText(currentText As String) As String

	End Interface
End Namespace
