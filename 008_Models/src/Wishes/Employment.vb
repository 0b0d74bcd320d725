' Data class for an employment in the wish context, distinct from Feeds.Employment. It flattens
' the default business and department into id, color, name and sort fields, and has no behavior.
Namespace Wishes
Public Class Employment
    Public Property EmploymentUID As Guid
    Public Property Color As Integer
    Public Property Foto As Byte()
    Public Property Nickname As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property Category As HumanResourcesEnums.MitarbeiterKategorie
    Public Property Gender As Boolean

    Public Property DefaultBusiness As Guid
    Public Property BusinessColor As Integer
    Public Property BusinessName As String
    Public Property BusinessSortId As Integer

    Public Property DefaultDepartment As Guid
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentSortId As Integer
End Class
End Namespace
