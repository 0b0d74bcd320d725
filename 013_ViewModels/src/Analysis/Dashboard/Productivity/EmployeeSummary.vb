' Data holders for a productivity dashboard: per-business daily figures, per-interval and
' per-business totals, and weekly summaries, each setting planned hours and sales beside actual
' ones. Only WeeklySummary computes anything, deriving sales per hour from its own Sales and
' WorkedHours.
Namespace Analysis.Dashboard.Productivity
    Public Class BusinessDayDetails
        Public Property BusinessId As Guid
        Public Property Day As Date


        Public Property PlannedHours As Double
        Public Property WorkedHours As Double
        ''' <summary>
        ''' The difference fields are set by callers and not derived here, so they can disagree with
        ''' the planned and actual values beside them.
        ''' </summary>
        Public Property HoursDifference As Double


        Public Property PlannedSales As Double
        Public Property Sales As Double
        Public Property SalesDifference As Double


        Public Property SalesPerHour As Double
        Public Property SalesPerHourThresholdColor As Integer
    End Class
    Public Class BusinessIntervalSummary
        Public Property DayName As String

        Public Property PlannedHours As Double
        Public Property RequiredHours As Double
        Public Property WorkedHours As Double

        Public Property PlannedSales As Double
        Public Property Sales As Double
    End Class
    Public Class BusinessSummary
        Public Property BusinessId As Guid
        Public Property BusinessName As String
        Public Property IntervalStart As Date
        Public Property IntervalEnd As Date


        Public Property PlannedHours As Double
        Public Property WorkedHours As Double

        Public Property PlannedSales As Double
        Public Property Sales As Double

        ''' <summary>
        ''' Stored and settable, unlike the computed WeeklySummary.SalesPerHour, so it is not kept
        ''' in step with Sales and WorkedHours.
        ''' </summary>
        Public Property SalesPerHour As Double
    End Class
    Public Class WeeklySummary

        Public Property DisplayName As String
        Public Property IntervalEnd As Date
        Public Property IntervalStart As Date

        Public Property PlannedSales As Double
        Public Property RequiredHours As Double
        Public Property Sales As Double

        Public Property Interval As Integer

        Public Property WorkedHours As Double
        Public Property SalesPerHoursThresholdColor As Integer
        Public Property SalesThresholdColor As Integer

        Public ReadOnly Property SalesPerHour As Double
            Get
                ' Double division by zero would not throw but yield Infinity or NaN, so zero hours
                ' gives 0 instead.
                If WorkedHours = 0 Then Return 0
                ' Sales 1000 over 3 worked hours gives 333.33; over 8 hours gives 125.
                Return Math.Round(Sales / WorkedHours, 2)
            End Get
        End Property
    End Class
End Namespace
