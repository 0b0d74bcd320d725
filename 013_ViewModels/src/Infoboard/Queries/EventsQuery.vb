' Selects the events that run on one day for the given businesses, returned as a predicate built
' from the values stored by the constructor.
Imports System.Linq.Expressions
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard.Queries

    Public Class EventsQuery
        Implements IQuery(Of [Event])

        Private _businesses As IEnumerable(Of Guid)
        Private _selectedDay As Date

        Public Sub New(businesses As IEnumerable(Of Guid), day As Date)
            _businesses = If(businesses, {}).ToList()
            _selectedDay = day
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of [Event], Boolean)) Implements IQuery(Of [Event]).AsExpression
            ' An event with an empty business UID passes the business check whatever list is
            ' given. Both day bounds are inclusive, so a one-day event matches its own day.
            Return Function(x) (x.BusinessUID = Guid.Empty OrElse _businesses.Contains(x.BusinessUID)) AndAlso x.StartDay <= _selectedDay AndAlso x.EndDay >= _selectedDay
        End Function
    End Class

End Namespace
