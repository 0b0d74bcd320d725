' Groups the article group, article, main group and waiter repositories under ClearChanges and
' SaveChanges; each of those repositories declares ClearChanges only.
Namespace Sales.Repositories
    Public Interface ISalesUnitOfWork


        ReadOnly Property ArticleGroups As IArticleGroupsRepository
        ReadOnly Property Articles As IArticlesRepository


        ReadOnly Property MainGroups As IMainGroupsRepository
        ReadOnly Property Waiters As IWaitersRepository

        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
