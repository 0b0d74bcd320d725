' Bundles four sales repositories behind one unit of work so their pending changes are committed
' together. Each repository keeps its own pending lists. SaveChanges opens one context, lets every
' repository stage its changes into it, commits them with a single context.SaveChanges and then
' clears every pending list.
Imports Lorvator.DataModels.HumanResources
Imports Models.Sales.Repositories

Namespace Sales
Public Class SalesUnitOfWork
    Implements ISalesUnitOfWork

    Private _articles As ArticlesRepository
    Private _articleGroups As ArticleGroupsRepository
    Private _mainGroups As MainGroupsRepository
    Private _waiters As WaitersRepository

    Private _contextFactory As Func(Of Entities)


    Public ReadOnly Property Articles As IArticlesRepository Implements ISalesUnitOfWork.Articles
        Get
            Return _articles
        End Get
    End Property

    Public ReadOnly Property ArticleGroups As IArticleGroupsRepository Implements ISalesUnitOfWork.ArticleGroups
        Get
            Return _articleGroups
        End Get
    End Property

    Public ReadOnly Property MainGroups As IMainGroupsRepository Implements ISalesUnitOfWork.MainGroups
        Get
            Return _mainGroups
        End Get
    End Property

    Public ReadOnly Property Waiters As IWaitersRepository Implements ISalesUnitOfWork.Waiters
        Get
            Return _waiters
        End Get
    End Property

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        _contextFactory = contextFactory
        ' All four share the factory: their reads make their own contexts, while their writes go
        ' through the one context opened in SaveChanges.
        _articleGroups = New ArticleGroupsRepository(contextFactory)
        _articles = New ArticlesRepository(contextFactory)
        _mainGroups = New MainGroupsRepository(contextFactory)
        _waiters = New WaitersRepository(contextFactory)
    End Sub

    ''' <summary>
    ''' Discards pending changes in every repository without touching the database.
    ''' </summary>
    Public Sub ClearChanges() Implements ISalesUnitOfWork.ClearChanges
        _articleGroups.ClearChanges()
        _articles.ClearChanges()
        _mainGroups.ClearChanges()
        _waiters.ClearChanges()
    End Sub

    Public Sub SaveChanges() Implements ISalesUnitOfWork.SaveChanges
        Using context = _contextFactory.Invoke
            ' With the connection opened explicitly, Entity Framework keeps it open for the
            ' context's lifetime, so the repositories' staging queries and the final save share
            ' one connection.
            context.Database.Connection.Open()

            _articleGroups.SaveChanges(context)
            _articles.SaveChanges(context)
            _mainGroups.SaveChanges(context)
            _waiters.SaveChanges(context)

            ' If this throws, ClearChanges is skipped and the pending lists stay intact, while
            ' Using still disposes the context.
            context.SaveChanges()

            ClearChanges()
        End Using
    End Sub

End Class
End Namespace
