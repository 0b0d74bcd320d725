' Reads per-day time summaries for one employment over a date range, filtered by worktime and
' absence states and optionally including deleted times. Both public methods open a read-only
' context, open its connection, and pass everything to a GetDayTimes overload that takes the
' context; the month variant first derives the range from a date.
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Employees

Namespace Employees
Partial Public Class EmployeeTimeSummariesRepository
    Implements IEmployeeTimeSummariesRepository

#Region "Reading"

    Public Function GetMonthDayTimes(employmentId As Guid, deadline As Date, worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of DayTimesSummary) Implements IEmployeeTimeSummariesRepository.GetMonthDayTimes
        Using context = _contextFactory().SetAsReadOnly
            ' Opening the connection explicitly keeps one connection open for the queries the
            ' overload runs, until the context is disposed.
            context.Database.Connection.Open()

            ' Time of day is dropped: a deadline of 15 March gives the interval 1 March to 31
            ' March.
            Dim intervalStart As Date = New Date(deadline.Year, deadline.Month, 1)
            Dim intervalEnd As Date = intervalStart.AddMonths(1).AddDays(-1)

            Return GetDayTimes(context, employmentId, intervalStart, intervalEnd, worktimesStates, absenceStates, getDeletedTimes)
        End Using
    End Function

    ''' <summary>
    ''' Takes caller-supplied bounds as is.
    ''' </summary>
    Public Function GetDayTimes(employmentId As Guid, intervalStart As Date, intervalEnd As Date, worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of DayTimesSummary) Implements IEmployeeTimeSummariesRepository.GetDayTimes
        Using context = _contextFactory().SetAsReadOnly
            context.Database.Connection.Open()

            Return GetDayTimes(context, employmentId, intervalStart, intervalEnd, worktimesStates, absenceStates, getDeletedTimes)
        End Using
    End Function

#End Region

End Class

End Namespace
