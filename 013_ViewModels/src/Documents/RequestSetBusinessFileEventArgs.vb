' Plain holder, not derived from EventArgs, carrying one document File.
Namespace Documents
Public Class RequestSetBusinessFileEventArgs

	Public Property File As Models.Documents.File

End Class
End Namespace
