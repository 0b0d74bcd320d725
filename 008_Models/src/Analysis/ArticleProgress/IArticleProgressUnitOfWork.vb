' Gives article-progress analysis its sales data and the shared states repository.
Imports Models.Analysis.ArticleProgress

Namespace Analysis.ArticleProgress
    Public Interface IArticleProgressUnitOfWork
        ReadOnly Property ArticleSales As IArticleSalesRepository
        ReadOnly Property States As Common.IStatesRepository
    End Interface
End Namespace
