' Holds one business's plan, real and budget hours and its sales for a day, and derives rounded
' differences between them on each read.
Namespace Analysis.TargetDifference
Public Class TargetDifferenceData
    Public Property BusinessId As Guid
    Public Property BusinessName As String
    Public Property Day As Date
    Public Property PlanHours As Double
    Public Property RealHours As Double
    Public Property BudgetHours As Double
    Public Property Sales As Double
    Public Property PlanSales As Double
    Public Property RealBudgetHours As Double
    Public Property TargetSalesPerHour As Double

    ReadOnly Property SalesDiff As Double
        Get
            ' Each difference is rounded to two decimals with Math.Round's default to-even
            ' midpoint rule. For example, Sales 1250.456 and PlanSales 1200 give 50.46.
            Return Math.Round(Sales - PlanSales, 2)
        End Get
    End Property

    ReadOnly Property PlanBudgetDiff As Double
        Get
            Return Math.Round(PlanHours - BudgetHours, 2)
        End Get
    End Property

    ReadOnly Property RealPlanHoursDiff As Double
        Get
            ' Positive when more hours were worked than planned, e.g. 8.5 real and 8 planned give
            ' 0.5.
            Return Math.Round(RealHours - PlanHours, 2)
        End Get
    End Property

    ReadOnly Property RealBudgetDiff As Double
        Get
            Return Math.Round(RealHours - BudgetHours, 2)
        End Get
    End Property
End Class
End Namespace
