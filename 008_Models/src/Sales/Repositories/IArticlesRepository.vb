' Stages article edits and reads the articles of a stock, given as an integer.
Namespace Sales.Repositories
    Public Interface IArticlesRepository

        Sub Add(article As Article)
        Sub Delete(article As Article)
        Sub MarkAsChanged(article As Article)
        Sub ClearChanges()

        Function GetStockArticles(stock As Integer) As IList(Of Article)

    End Interface
End Namespace
