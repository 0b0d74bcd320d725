' Loads article sales selected by a single ArticleSalesFilter object.
Namespace Analysis.ArticleProgress
    Public Interface IArticleSalesRepository
        Function GetData(ByVal filter As ArticleSalesFilter) As IEnumerable(Of ArticleSale)
    End Interface
End Namespace
