' Filters event tops down to those whose event is in the given set, returned as an expression a
' repository can apply.
Imports Models.Infoboard
Imports Models.Repositories


Namespace Infoboard.Queries

    Public Class EventTopsQuery
        Implements IQuery(Of EventTop)

        Private _events As IEnumerable(Of Guid)

        Public Sub New(events As IEnumerable(Of Guid))
            ' A null list becomes an empty list, which matches no event top.
            _events = If(events, {}).ToList()
        End Sub

        Public Function AsExpression() As Linq.Expressions.Expression(Of Func(Of EventTop, Boolean)) Implements IQuery(Of EventTop).AsExpression
            Return Function(x) _events.Contains(x.EventUID)
        End Function

    End Class

End Namespace
