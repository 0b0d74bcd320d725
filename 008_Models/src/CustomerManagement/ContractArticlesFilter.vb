' Three flags and an optional day for narrowing a contract article list.
Namespace CustomerManagement
Public Class ContractArticlesFilter

  Public Property GetDeleted As Boolean
  Public Property GetFuture As Boolean
  Public Property GetOld As Boolean
  Public Property ForDay As Date?

End Class
End Namespace
