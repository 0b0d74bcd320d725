' Event data carrying a Boolean delete flag that starts as False.
Namespace Documents
Public Class RequestDeleteDocumentEventArgs
	Inherits EventArgs


	Public Property DeleteDocument As Boolean = False

End Class
End Namespace
