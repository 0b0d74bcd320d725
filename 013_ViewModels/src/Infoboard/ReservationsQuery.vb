' Builds a filter that selects reserved resources overlapping one calendar day, limited to the
' given businesses and, where a reservation names a department, to the given departments.
Imports System.Collections.Generic
Imports System.Linq

Imports System.Linq.Expressions

Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard

    Public Class ReservationsQuery
        Implements IQuery(Of ReservedResources)

        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _day As Date

        Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date)
            ' Nothing becomes an empty list, so a query built without businesses matches no
            ' reservation.
            _businesses = (If(businesses, {})).ToList
            _departments = (If(departments, {})).ToList
            _day = day
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of ReservedResources, Boolean)) Implements IQuery(Of ReservedResources).AsExpression
            Dim day As Date = _day.Date, nextDay As Date = day.AddDays(1)
            ' The day is the half-open range from day up to nextDay: a reservation ending exactly
            ' at midnight when the day starts still matches, and one starting at the next midnight
            ' does not. Reservations without a department pass the department test.
            Return Function(x) _businesses.Contains(x.BusinessUID) AndAlso
                               (x.DepartmentUID Is Nothing OrElse _departments.Contains(x.DepartmentUID.Value)) AndAlso
                               x.From < nextDay AndAlso x.Until >= day
        End Function

    End Class

End Namespace
