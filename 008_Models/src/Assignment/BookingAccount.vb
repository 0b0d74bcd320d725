' Describes a booking account with number, name, color and sort order, optionally linked to a
' category and a group.
Namespace Assignment
Public Class BookingAccount
    Public Property Id As Guid
    Public Property CategoryId As Guid?
    Public Property GroupId As Guid?
    Public Property AccountNumber As Integer
    Public Property Color As Integer
    Public Property Name As String
    Public Property SortId As Integer
End Class
End Namespace
