Namespace Analysis.ArticleProgress
    ''' <summary>
    ''' One sale of an article, with the periods it falls in and its category.
    ''' </summary>
    Public Class ArticleSale
        Public Property Year As Integer
        Public Property YearHalf As Integer
        Public Property Quarter As Integer
        Public Property Month As Integer
        Public Property Category As String
        Public Property CategoryColor As Integer
        Public Property Brutto As Double
    End Class
End Namespace
