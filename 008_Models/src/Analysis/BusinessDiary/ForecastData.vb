' Holds forecast sales, hours and a sales-per-hour figure that is stored as given, not derived.
Namespace Analysis.BusinessDiary
    Public Class ForecastData
        Public Property Sales As Double
        Public Property Hours As Double
        Public Property SalesPerHour As Double
    End Class
End Namespace
