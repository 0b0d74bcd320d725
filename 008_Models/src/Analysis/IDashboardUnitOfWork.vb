' Supplies a dashboard with business days, businesses, thresholds and worktimes. It draws the
' productivity, assignment and worktime repositories together behind read-only properties.
Imports Models.Analysis.Dashboard.Productivity

Namespace Analysis
    Public Interface IDashboardUnitOfWork
        ReadOnly Property BusinessDays As IBusinessDaysRepository
        ReadOnly Property Businesses As Assignment.IBusinessesRepository
        ReadOnly Property Thresholds As IThresholdsRepository
        ReadOnly Property Worktimes As Worktimes.IWorktimesRepository
    End Interface
End Namespace
