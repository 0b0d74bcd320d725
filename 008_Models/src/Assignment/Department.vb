' Carries a department's identity and display data; Businesses is a Guid sequence that this class
' never checks for null or duplicates.
Namespace Assignment
Public Class Department

    Public Property Businesses As IEnumerable(Of Guid)

    Public Property DepartmentUID As Guid

    Public Property Color As Integer

    Public Property Name As String

    Public Property Shortname As String

    Public Property SortId As Integer

End Class
End Namespace
