' Plain holder, not derived from EventArgs, with two Boolean outcome flags.
Namespace Documents
Public Class RequestReassignDocumentEventArgs

	Public Property Reassigned As Boolean
	Public Property RemoveOldFile As Boolean

End Class
End Namespace
