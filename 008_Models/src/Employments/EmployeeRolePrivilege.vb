' Stores the integer permission value a role holds for one program and function, and raises
' ValueChanged only when Value is set to a different number.
Imports System

Namespace Employments
Public Class EmployeeRolePrivilege

    Public Event ValueChanged(sender As EmployeeRolePrivilege)

    Private _value As Integer

    Public Property PrivilegeUID As Guid

    Public Property RoleUID As Guid

    Public Property ProgramId As HumanResourcesEnums.ProgrammIds

    Public Property [Function] As HumanResourcesEnums.Mitarbeiterrechte

    Public Property Value As Integer
        Get
            Return _value
        End Get
        Set(value As Integer)
            ' An equal assignment stays silent, so repeated sets do not notify listeners.
            If _value <> value Then
                _value = value
                RaiseEvent ValueChanged(Me)
            End If
        End Set
    End Property

End Class

End Namespace
