' Stages article group edits and reads the groups of a stock, given as an integer.
Namespace Sales.Repositories
    Public Interface IArticleGroupsRepository

        Sub Add(group As ArticleGroup)
        Sub Delete(group As ArticleGroup)
        Sub MarkAsChanged(group As ArticleGroup)
        Sub ClearChanges()

        Function GetStockGroups(stock As Integer) As IList(Of ArticleGroup)

    End Interface
End Namespace
