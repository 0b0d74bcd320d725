' Groups minimum and maximum days, hours and salary an employment may reach per month, plus days
' and hours per week and per year.
Imports HumanResourcesEnums

Namespace Employments
Public Class EmploymentLimits

    ''' <summary>
    ''' Each bound is an independent Double that starts at 0; nothing here checks that a minimum
    ''' stays below its maximum.
    ''' </summary>
    Public Property MonthlyDaysMaximum As Double
    Public Property MonthlyDaysMinimum As Double
    Public Property MonthlyHoursMaximum As Double
    Public Property MonthlyHoursMinimum As Double
    Public Property MonthlySalaryMaximum As Double
    Public Property MonthlySalaryMinimum As Double

    Public Property WeeklyDaysMaximum As Double
    Public Property WeeklyDaysMinimum As Double
    Public Property WeeklyHoursMaximum As Double
    Public Property WeeklyHoursMinimum As Double
    Public Property YearlyDaysMaximum As Double
    Public Property YearlyDaysMinimum As Double
    Public Property YearlyHoursMaximum As Double
    Public Property YearlyHoursMinimum As Double

End Class
End Namespace
