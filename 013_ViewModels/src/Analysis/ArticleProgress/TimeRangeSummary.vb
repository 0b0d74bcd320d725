Namespace Analysis.ArticleProgress
    ''' <summary>
    ''' One row of the article progress chart: the gross sales of one category in one period.
    ''' </summary>
    Public Class TimeRangeSummary
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        ''' <summary>The period's label, e.g. "Q2/2024", "1/2024" or "Mär/2024".</summary>
        Public Property TimeRange As String
        Public Property Value As Double
    End Class
End Namespace
