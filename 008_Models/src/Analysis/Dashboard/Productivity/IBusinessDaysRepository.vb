' Returns per-day summaries for sets of business and department ids within a date interval. The
' Boolean loadSales is handed to the implementation alongside the filters.
Namespace Analysis.Dashboard.Productivity
    Public Interface IBusinessDaysRepository
        Function GetDaySummaries(ByVal businesses As IEnumerable(Of Guid),
                                 ByVal departments As IEnumerable(Of Guid),
                                 ByVal intervalStart As Date,
                                 ByVal intervalEnd As Date,
                                 ByVal loadSales As Boolean) As IList(Of BusinessDaySummary)
    End Interface
End Namespace
