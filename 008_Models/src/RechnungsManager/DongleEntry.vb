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

  ''' <summary>
  ''' Two entries are the same dongle when customer and serial number match; Nothing equals only
  ''' Nothing.
  ''' </summary>
  Public Shared Operator =(left As DongleEntry, right As DongleEntry) As Boolean
    If left Is Nothing OrElse right Is Nothing Then Return left Is right
    Return left.CustomerId = right.CustomerId AndAlso String.Equals(left.Serialnumber, right.Serialnumber)
  End Operator

  Public Shared Operator <>(left As DongleEntry, right As DongleEntry) As Boolean
    Return Not left = right
  End Operator

End Class
End Namespace
