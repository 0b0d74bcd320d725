' Describes an employment for planning, flattened with its business and department names, sort
' keys and colors and its employee category, plus applicability entries that narrow where it
' applies.
Imports HumanResourcesEnums

Namespace Plans.Planning

    Public Class Employment
        Public Property EmploymentId As Guid
        Public Property EmploymentName As String
        Public Property EmploymentSortId As Integer
        Public Property Category As MitarbeiterKategorie
        Public Property BusinessId As Guid
        Public Property BusinessName As String
        Public Property BusinessSortId As Integer
        Public Property BusinessColor As Integer
        Public Property DepartmentId As Guid
        Public Property DepartmentName As String
        Public Property DepartmentSortId As Integer
        Public Property DepartmentColor As Integer
        ''' <summary>
        ''' Starts as an empty list, so entries can be added without a null check.
        ''' </summary>
        Public Property Applicabilities As New List(Of EmploymentApplicability)

    End Class

End Namespace
