Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
  ''' <summary>
  ''' Money accounts of the given businesses and departments whose visibility is at or below the
  ''' given level; a null list matches nothing.
  ''' </summary>
  Public Class DefaultMoneyAccountsQuery
    Implements IQuery(Of MoneyAccount)

    Private _businesses As IEnumerable(Of Guid)
    Private _departments As IEnumerable(Of Guid)
    Private _visibility As Sichtbarkeitslevel

    Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), visibility As Sichtbarkeitslevel)
      _businesses = If(businesses, New Guid() {})
      _departments = If(departments, New Guid() {})
      _visibility = visibility
    End Sub

    Public Function AsExpression() As Expression(Of Func(Of MoneyAccount, Boolean)) Implements IQuery(Of MoneyAccount).AsExpression
      Return Function(x) _businesses.Contains(x.BusinessUID) AndAlso _departments.Contains(x.DepartmentUID) AndAlso x.Visibility <= _visibility
    End Function
  End Class
End Namespace
