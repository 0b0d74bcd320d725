' Collects a day's forecast, plan and actual sales, hours and costs, and derives ratios from them;
' each derived property returns 0 instead of dividing when its divisor is zero or negative.
Namespace Analysis.BusinessDiary
    Public Class DaySums
        Public Property ForecastSales As Double
        Public Property ForecastBudgetHours As Double
        Public ReadOnly Property ForecastSalesPerHour As Double
            Get
                ' Unlike the other ratios here, this one is not rounded.
                Return If(Not (ForecastBudgetHours > 0), 0R, ForecastSales / ForecastBudgetHours)
            End Get
        End Property
        Public Property PlanHours As Double
        Public Property PlanCosts As Double
        Public Property Sales As Double
        Public Property Hours As Double
        Public Property Costs As Double

        Public ReadOnly Property PlanCostShare As Double
            Get
                ' Plan costs as a percentage of forecast sales, rounded to two places; for
                ' example, plan costs of 300 on forecast sales of 1200 give 25.
                Return Math.Round(If(ForecastSales > 0, PlanCosts / ForecastSales * 100, 0), 2)
            End Get
        End Property

        Public ReadOnly Property RealCostShare As Double
            Get
                Return Math.Round(If(Sales > 0, Costs / Sales * 100, 0), 2)
            End Get
        End Property

        Public ReadOnly Property RealBudgetHours As Double
            Get
                ' This recomputes the forecast rate rather than reading ForecastSalesPerHour; the
                ' result is the hours that actual sales would need at that rate, so forecast 1000
                ' over 10 hours gives 100, and actual sales of 1250 yield 12.5.
                Dim forecastRate = If(ForecastBudgetHours > 0, ForecastSales / ForecastBudgetHours, 0)
                Return Math.Round(If(forecastRate > 0, Sales / forecastRate, 0), 2)
            End Get
        End Property

        Public ReadOnly Property PlannedSalesPerHour As Double
            Get
                ' Divides forecast sales, not actual sales, by plan hours.
                Return If(Not (PlanHours > 0), 0, Math.Round(ForecastSales / PlanHours, 2))
            End Get
        End Property

        Public ReadOnly Property SalesPerHour As Double
            Get
                Return If(Not (Hours > 0), 0, Math.Round(Sales / Hours, 2))
            End Get
        End Property
    End Class
End Namespace
