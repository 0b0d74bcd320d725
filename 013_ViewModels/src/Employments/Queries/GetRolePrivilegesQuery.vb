' Builds a filter expression that matches EmployeeRolePrivilege records whose RoleUID is among the
' given role IDs.
Imports System.Linq.Expressions
Imports Models.Employments
Imports Models.Repositories

Namespace Employments.Queries
    Public Class GetRolePrivilegesQuery
        Implements IQuery(Of EmployeeRolePrivilege)

        Private _roleIds As IEnumerable(Of Guid)

        Sub New(roleIds As IEnumerable(Of Guid))
            ' A null roleIds becomes an empty list, so the query then matches no privileges;
            ' ToList takes a snapshot of the IDs at construction.
            _roleIds = If(roleIds, {}).ToList()
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Models.Employments.EmployeeRolePrivilege, Boolean)) Implements IQuery(Of EmployeeRolePrivilege).AsExpression
            Return Function(x) _roleIds.Contains(x.RoleUID)
        End Function
    End Class
End Namespace
