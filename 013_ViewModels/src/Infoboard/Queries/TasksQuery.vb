Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard.Queries

    ''' <summary>
    ''' The tasks of the chosen businesses and departments that are due on the day or have no
    ''' deadline; done and cancelled tasks only when they are to be shown.
    ''' </summary>
    Public Class TasksQuery
        Implements IQuery(Of Task)

        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _day As Date
        Private _showDoneTasks As Boolean

        Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date, showDoneTasks As Boolean)
            _businesses = If(businesses, {}).ToList()
            _departments = If(departments, {}).ToList()
            _day = day.Date
            _showDoneTasks = showDoneTasks
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Task, Boolean)) Implements IQuery(Of Task).AsExpression
            Dim nextDay = _day.AddDays(1)
            Return Function(x) _businesses.Contains(x.BusinessUID) AndAlso _departments.Contains(x.DepartmentUID) AndAlso
                               (x.Deadline Is Nothing OrElse x.Deadline < nextDay) AndAlso
                               (_showDoneTasks OrElse (x.StateInternal <> AufgabenStatusInternals.Done AndAlso x.StateInternal <> AufgabenStatusInternals.Cancelled))
        End Function

    End Class

End Namespace
