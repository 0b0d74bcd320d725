' Hour totals for one employment grouped by year, month and week; unlike the daily summary, these
' periods and the worktime count are stored values.
Namespace Employees
Public Class WeeklyTimesSummary
    Public Property EmploymentId As Guid
    Public Property Year As Integer
    Public Property Month As Integer
    Public Property Week As Integer

    ''' <summary>
    ''' Throws if Year or Month is outside the valid date range, such as the default 0.
    ''' </summary>
    Public ReadOnly Property FirstDayOfMonth As Date
        Get
            Return New Date(Year, Month, 1)
        End Get
    End Property

    Public Property AbsenceHours As Double

    Public Property RequiredHours As Double

    Public Property WorkedHours As Double

    Public Property CompensationHours As Double

    Public Property DifferenceHours As Double

    Public Property BalanceHours As Double

    Public Property WorktimesCount As Integer

    Public Overrides Function ToString() As String
        Return $"Y:{Year} M:{Month} W:{Week}"
    End Function
End Class
End Namespace
