' Builds a filter expression that matches EmployeeRoleAssignment records whose EmploymentUID
' equals the ID captured at construction; the ID stays fixed for the query's lifetime because
' nothing else sets it.
Imports System.Linq.Expressions
Imports Models.Employments
Imports Models.Repositories

Namespace Employments.Queries
    Public Class GetEmployeeRoleAssignmentsQuery
        Implements IQuery(Of EmployeeRoleAssignment)

        Private _employmentUID As Guid

        Sub New(employmentUID As Guid)
            _employmentUID = employmentUID
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Models.Employments.EmployeeRoleAssignment, Boolean)) Implements IQuery(Of EmployeeRoleAssignment).AsExpression
            Return Function(x) x.EmploymentUID = _employmentUID
        End Function
    End Class
End Namespace
