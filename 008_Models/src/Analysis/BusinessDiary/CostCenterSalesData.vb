' Data holders for business-diary sales by cost center: totals per center with stock, counts and a
' percent, sales per day keyed by hour, and a breakdown by article group.
Namespace Analysis.BusinessDiary
    Public Class CostCenterSalesData
        Public Property Stock As Integer
        Public Property CostCenterId As Integer
        Public Property CostCenter As String
        Public Property Sales As Double
        Public Property NumberOfArticles As Integer
        Public Property NumberOfOrders As Integer
        Public Property Percent As Double
    End Class

    Public Class CostCenterSalesDetails
        Public Property Day As Date
        ''' <summary>
        ''' HourlySales starts as an empty dictionary, so entries can be added at once;
        ''' ArticleGroupSales starts as Nothing and must be assigned before use.
        ''' </summary>
        Public Property HourlySales As New Dictionary(Of Integer, Double)
        Public Property ArticleGroupSales As List(Of ArticleGroupSalesData)
    End Class

    Public Class ArticleGroupSalesData
        Public Property ArticleGroupId As Integer
        Public Property ArticleGroup As String
        Public Property SalesPercent As Double
        Public Property Sales As Double
    End Class
End Namespace
