' Event data carrying a Boolean save flag that starts as False.
Namespace Documents
Public Class RequestSaveChangedDocumentsEventArgs
	Inherits EventArgs


	Public Property SaveChangedDocuments As Boolean = False

End Class
End Namespace
