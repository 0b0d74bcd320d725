' Pairs a contract state's numeric Id with its display name.
Namespace RechnungsManager
Public Class ContractState

  Public Property Id As Integer

  Public Property Name As String

End Class
End Namespace
