' Returns per-day summaries for the given tasks over a date range, measured by points or by count.
Namespace TaskManagement

    Public Interface ITaskSummariesRepository

        Function GetDailyTaskSummaries(ByVal taskIds As IEnumerable(Of Guid), ByVal from As Date, until As Date, summaryMode As TaskSummaryMode) As IList(Of TaskDaySummary)

    End Interface

End Namespace
