' Describes a department with its name, sort position and the businesses it belongs to, referenced
' by Guid.
Namespace Organization
    Public Class Department
        Public Property Businesses As IEnumerable(Of Guid)
        Public Property DepartmentUID As Guid
        Public Property Name As String
        Public Property SortId As Integer
    End Class
End Namespace
