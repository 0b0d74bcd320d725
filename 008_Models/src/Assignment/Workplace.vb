' Describes a workplace as plain properties, repeating its business and department identifiers and
' names beside its own display data.
Namespace Assignment
Public Class Workplace

    Public Property WorkplaceUID As Guid

    Public Property Color As Integer

    ''' <summary>
    ''' Deletion is only a flag here; this class removes nothing.
    ''' </summary>
    Public Property IsDeleted As Boolean

    Public Property Name As String

    Public Property Shortname As String

    Public Property SortId As Integer

    Public Property BusinessUID As Guid

    Public Property BusinessName As String

    Public Property DepartmentUID As Guid

    Public Property DepartmentName As String
End Class
End Namespace
