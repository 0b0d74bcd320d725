' Describes an employment group by ID, name, sort order and deletion flag.
Namespace Assignment
Public Class EmploymentGroup
    Public Property GroupUID As Guid
    Public Property IsDeleted As Boolean
    Public Property Name As String
    Public Property SortId As Integer
End Class
End Namespace
