Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Employees
Imports Models.Repositories

Namespace Employees.Queries
  ''' <summary>
  ''' Employments of the given businesses and departments in one of the given states; a null list
  ''' matches nothing. Employment holds no per-diem field, so eligibleForPerDiemAtDifferentWorkplacesOnly
  ''' (False at its only caller) narrows nothing.
  ''' </summary>
  Public Class EmployeeListQuery
    Implements IQuery(Of Employment)

    Private _businesses As IEnumerable(Of Guid)
    Private _departments As IEnumerable(Of Guid)
    Private _states As IEnumerable(Of Beschäftigungsstatus)

    Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), states As IEnumerable(Of Beschäftigungsstatus), eligibleForPerDiemAtDifferentWorkplacesOnly As Boolean)
      _businesses = If(businesses, New Guid() {})
      _departments = If(departments, New Guid() {})
      _states = If(states, New Beschäftigungsstatus() {})
    End Sub

    Public Function AsExpression() As Expression(Of Func(Of Employment, Boolean)) Implements IQuery(Of Employment).AsExpression
      Return Function(x) _businesses.Contains(x.DefaultBusiness) AndAlso _departments.Contains(x.DefaultDepartment) AndAlso _states.Contains(x.State)
    End Function
  End Class
End Namespace
