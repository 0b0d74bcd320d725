' Builds a LINQ expression that matches every split booking whose BookingUID is in the given id
' list.
Imports System.Linq.Expressions
Imports ExtensionMethods
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
    Public Class DefaultSplitBookingsQuery
        Implements IQuery(Of SplitBooking)

        Private _bookingIds As IEnumerable(Of Guid)

        Public Sub New(bookingIds As IEnumerable(Of Guid))
            ' A null id list becomes an empty list, which matches nothing. ToList fixes the ids at
            ' construction, so later changes to the caller's sequence do not reach the query.
            _bookingIds = If(bookingIds, New Guid() {}).ToList()
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of SplitBooking, Boolean)) Implements IQuery(Of SplitBooking).AsExpression
            Return Function(x) _bookingIds.Contains(x.BookingUID)
        End Function
    End Class
End Namespace
