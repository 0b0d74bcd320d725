Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard.Queries

    ''' <summary>
    ''' The plans of the chosen businesses whose employment's default department is chosen, booked
    ''' from the first to the last day, both inclusive, and whose state has reached the minimum.
    ''' </summary>
    Public Class PlansQuery
        Implements IQuery(Of Plan)

        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _firstDay As Date
        Private _lastDay As Date
        Private _minimumState As PlanStatus

        Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), firstDay As Date, lastDay As Date, minimumState As PlanStatus)
            _businesses = If(businesses, {}).ToList()
            _departments = If(departments, {}).ToList()
            _firstDay = firstDay.Date
            _lastDay = lastDay.Date
            _minimumState = minimumState
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Plan, Boolean)) Implements IQuery(Of Plan).AsExpression
            Return Function(x) _businesses.Contains(x.BusinessUID) AndAlso _departments.Contains(x.EmploymentDefaultDepartmentUID) AndAlso
                               x.BookingDay >= _firstDay AndAlso x.BookingDay <= _lastDay AndAlso x.State >= _minimumState
        End Function

    End Class

End Namespace
