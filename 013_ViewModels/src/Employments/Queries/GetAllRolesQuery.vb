' Builds a filter expression over EmployeeRole records from a flag for including deleted roles and
' a set of role IDs to leave out.
Imports System.Linq.Expressions
Imports Models.Employments
Imports Models.Repositories

Namespace Employments.Queries

    Public Class GetAllRolesQuery
        Implements IQuery(Of EmployeeRole)

        Private _getDeleted As Boolean
        Private _excludedRoles As IEnumerable(Of Guid)

        Sub New(getDeleted As Boolean, excludedRoles As IEnumerable(Of Guid))
            _getDeleted = getDeleted
            _excludedRoles = If(excludedRoles, {}).ToList()
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Models.Employments.EmployeeRole, Boolean)) Implements IQuery(Of EmployeeRole).AsExpression
            ' A true getDeleted lets every role through, so the exclusion list is then ignored.
            Return Function(x) _getDeleted OrElse (Not x.IsDeleted AndAlso Not _excludedRoles.Contains(x.RoleUID))
        End Function
    End Class
End Namespace
