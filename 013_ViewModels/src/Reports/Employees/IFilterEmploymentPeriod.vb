' Boolean flag for whether the date filter also filters by employment period.
Namespace Reports.Employees
Public Interface IFilterEmploymentPeriod
    ReadOnly Property FilterEmploymentPeriodOnDateFilter As Boolean
End Interface
End Namespace
