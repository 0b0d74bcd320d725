' Builds a filter expression that selects denominations recorded for one calendar day on any of
' the given money accounts.
Imports System.Linq.Expressions
Imports Models.Repositories
Imports Models.Cashbook
Imports HumanResourcesEnums

Namespace Cashbook
  Public Class MoneyAccountsDayDenominationsQuery
    Implements IQuery(Of Denomination)

    Private _day As Date
    Private _moneyAccounts As IEnumerable(Of Guid)

    Public Sub New(day As Date, moneyAccounts As IEnumerable(Of Guid))
      ' Dropping the time turns 14:30 into midnight of that day, so only Day values at that
      ' midnight match.
      _day = day.Date
      _moneyAccounts = If(moneyAccounts, New Guid() {})
    End Sub

    Public Function AsExpression() As Expression(Of Func(Of Denomination, Boolean)) Implements IQuery(Of Denomination).AsExpression
      Return Function(x) _moneyAccounts.Contains(x.MoneyAccountUID) AndAlso x.Day = _day
    End Function
  End Class
End Namespace
