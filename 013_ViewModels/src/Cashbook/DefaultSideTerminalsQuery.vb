' Builds a LINQ expression that selects side terminals whose money account appears in a given
' list. Deleted and inactive terminals are left out unless the matching constructor flag allows
' them. The account list is copied with ToList once, in the constructor, so the expression always
' sees that fixed snapshot.
Imports System.Linq.Expressions
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
    ''' <summary>
    ''' Predicate um alle SideTerminals mit der MoneyAccountUID einer der gegebenen Liste zu selektieren
    ''' </summary>
    Public Class DefaultSideTerminalsQuery
        Implements IQuery(Of SideTerminal)

        Private _getInactive As Boolean
        Private _getDeleted As Boolean
        Private _moneyAccounts As IEnumerable(Of Guid)

        Public Sub New(moneyAccounts As IEnumerable(Of Guid), Optional getDeleted As Boolean = False, Optional getInactive As Boolean = False)
            ' A null account list becomes an empty list, so the expression then matches no
            ' terminal at all.
            _moneyAccounts = If(moneyAccounts, New Guid() {}).ToList()
            _getDeleted = getDeleted
            _getInactive = getInactive
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of SideTerminal, Boolean)) Implements IQuery(Of SideTerminal).AsExpression
            ' Each flag only widens the filter: getDeleted=True drops the IsDeleted check and
            ' getInactive=True drops the IsActive check. With both left False, only active,
            ' undeleted terminals pass.
            Return Function(x) _moneyAccounts.Contains(x.MoneyAccountUID) AndAlso (_getDeleted OrElse Not x.IsDeleted) AndAlso (_getInactive OrElse x.IsActive)
        End Function
    End Class
End Namespace
