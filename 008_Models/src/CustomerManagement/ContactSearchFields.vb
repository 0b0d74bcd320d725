' Plain holder for two string search values, Email and Telefone.
Namespace CustomerManagement
Public Class ContactSearchFields

  Public Property Email As String
  Public Property Telefone As String

End Class
End Namespace
