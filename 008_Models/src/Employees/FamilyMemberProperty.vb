' Stores one property value recorded for a family member, linked by FamilyMemberUID, with the
' property's display data and its category and group names copied into the same object.
Namespace Employees
Public Class FamilyMemberProperty
    Public Property FamilyMemberPropertyUID As Guid
    Public Property FamilyMemberUID As Guid
    Public Property Note As String
    Public Property Value As String
    Public Property PropertyUID As Guid
    Public Property PropertyName As String
    Public Property PropertyShortName As String
    Public Property PropertySortId As Integer
    Public Property PropertyColor As Integer
    Public Property PropertyIcon As Byte()
    ''' <summary>
    ''' These ids are non-nullable Guids, so a missing link reads as Guid.Empty.
    ''' </summary>
    Public Property PropertyCategoryUID As Guid
    Public Property PropertyCategoryName As String
    Public Property PropertyGroupUID As Guid
    Public Property PropertyGroupName As String
End Class
End Namespace
