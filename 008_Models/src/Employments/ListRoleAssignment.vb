' Describes one role assignment of an employment for listing, tagged with its Source and carrying
' role display data and optional validity bounds.
Imports System

Namespace Employments
Public Class ListRoleAssignment

    Public Property Id As Guid

    Public Property EmploymentId As Guid

    Public Property Source As RoleSources

    Public Property RoleId As Guid

    Public Property RoleColor As Integer
    Public Property RoleName As String
    Public Property ValidFrom As DateTime?
    Public Property ValidUntil As DateTime?

End Class

End Namespace
