' Provides monthly time summaries from an injected factory for Entities contexts; the
' single-employment overload wraps its id in a one-element array and forwards to the array-based
' overload.
Imports Models.Employees
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources

Namespace Employees
    Partial Public Class EmployeeTimeSummariesRepository
        Implements IEmployeeTimeSummariesRepository

        ''' <summary>
        ''' Factory for Entities contexts, never Nothing once the constructor has finished.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejecting a missing factory here surfaces the error at construction instead of at
            ' the first query.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub

        Public Function GetMonthlyTimesSummary(employmentId As Guid, intervalStart As Date, intervalEnd As Date, worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), planStates As IEnumerable(Of PlanStatus), absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of MonthlyTimesSummary) Implements IEmployeeTimeSummariesRepository.GetMonthlyTimesSummary
            ' All filters and getDeletedTimes are passed through unchanged.
            Return GetMonthlyTimesSummary(New Guid() {employmentId}, intervalStart, intervalEnd, worktimesStates, planStates, absenceStates, getDeletedTimes)
        End Function

    End Class
End Namespace
