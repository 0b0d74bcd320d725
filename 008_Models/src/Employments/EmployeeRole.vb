' Describes one role with its identifier, display color, names, sort position and deletion flag,
' and also carries the identifier, color and name of its category, group and type.
Imports System

Namespace Employments
Public Class EmployeeRole

    Public Property RoleUID As Guid

    Public Property Color As Integer

    Public Property IsDeleted As Boolean

    Public Property Name As String

    Public Property Shortname As String

    Public Property SortId As Int32

    ''' <summary>
    ''' Nullable, so a role may have no category; the matching color and name are plain values with
    ''' no null marker.
    ''' </summary>
    Public Property CategoryUID As Nullable(Of Guid)

    Public Property CategoryColor As Integer

    Public Property CategoryName As String

    Public Property GroupUID As Nullable(Of Guid)

    Public Property GroupColor As Integer

    Public Property GroupName As String

    Public Property TypeUID As Nullable(Of Guid)

    Public Property TypeColor As Integer

    Public Property TypeName As String

End Class

End Namespace
