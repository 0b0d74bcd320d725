' Holds actual, plan and statistical figures for each hour of the business diary, plus a smaller
' per-hour record of maximum, average and minimum.
Namespace Analysis.BusinessDiary
    Public Class HourData
        Public Property Day As Date
        Public Property Hour As Integer
        Public ReadOnly Property HourDate As Date
            Get
                ' The time part of Day is dropped before Hour is added, so Day at 08:15 with Hour
                ' 17 gives 17:00 that day.
                Return Me.Day.Date.AddHours(Me.Hour)
            End Get
        End Property
        Public Property Hours As Double
        Public Property PlanHours As Double
        Public Property Sales As Double
        ''' <summary>
        ''' The hours statistics have a maximum and an average but no minimum, unlike the sales
        ''' statistics below.
        ''' </summary>
        Public Property MaximumHours As Double
        Public Property AverageHours As Double
        Public Property MaximumSales As Double
        Public Property AverageSales As Double
        Public Property MinimumSales As Double
    End Class

    Public Class HourlyMetadata
        Public Property Hour As Integer
        Public Property Maximum As Double
        Public Property Average As Double
        Public Property Minimum As Double
    End Class
End Namespace
