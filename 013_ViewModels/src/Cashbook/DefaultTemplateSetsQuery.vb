' Builds a filter expression that selects booking template sets belonging to one of the given
' money accounts and not flagged as deleted.
Imports System.Linq.Expressions
Imports Models.Repositories
Imports Models.Cashbook
Imports HumanResourcesEnums

Namespace Cashbook
  Public Class DefaultTemplateSetsQuery
    Implements IQuery(Of BookingTemplateSet)

    Private _moneyAccounts As IEnumerable(Of Guid)

    Public Sub New(moneyAccounts As IEnumerable(Of Guid))
      ' A null list is replaced by an empty one, so the filter then matches no set at all.
      _moneyAccounts = If(moneyAccounts, New Guid() {})
    End Sub

    Public Function AsExpression() As Expression(Of Func(Of BookingTemplateSet, Boolean)) Implements IQuery(Of BookingTemplateSet).AsExpression
      Return Function(x) _moneyAccounts.Contains(x.MoneyAccountUID) AndAlso Not x.IsDeleted
    End Function
  End Class
End Namespace
