Imports HumanResourcesEnums

Namespace RechnungsManager
Public Class DongleEntry

  Public Property CustomerId As Integer

  Public Property DongleDay As Date

  Public Property Note As String

  ''' <summary>
  ''' Nullable, unlike DongleDay, so an entry may have no return day.
  ''' </summary>
  Public Property ReturnDay As Date?

  Public Property Serialnumber As String

End Class
End Namespace
