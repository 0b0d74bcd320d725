' Maps rows of the period sales article table to Sales Article models and back, on top of
' RepositoryBase's pending lists. Reads open a fresh read-only context from the factory, filter by
' an expression that runs inside the query, then hand the result and two selectors to
' HandleLocalChanges so pending local edits can be reflected. Add, Delete and MarkAsChanged only
' queue models in the base's _added, _changed and _deleted lists. SaveChanges later writes those
' lists into a caller-supplied context; nothing here commits that context or clears the lists.
Imports System.Linq.Expressions

Namespace Sales
    Public Class ArticlesRepository
        Inherits RepositoryBase(Of Models.Sales.Article)
        Implements Models.Sales.Repositories.IArticlesRepository
        ''' <summary>
        ''' Invoked once per read, so each query gets its own short-lived context.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub
        Public Overrides Sub Add(article As Models.Sales.Article) Implements Models.Sales.Repositories.IArticlesRepository.Add
            MyBase.Add(article)
        End Sub
        Public Overrides Sub Delete(article As Models.Sales.Article) Implements Models.Sales.Repositories.IArticlesRepository.Delete
            MyBase.Delete(article)
        End Sub
        Public Overrides Sub MarkAsChanged(article As Models.Sales.Article) Implements Models.Sales.Repositories.IArticlesRepository.MarkAsChanged
            MyBase.MarkAsChanged(article)
        End Sub
        Public Overrides Sub ClearChanges() Implements Models.Sales.Repositories.IArticlesRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub
        ''' <summary>
        ''' The database filter uses BestandId, while the local filter uses the model's Stock. Both
        ''' name the same column, so fetched and pending articles are matched by the same stock
        ''' number, keyed by Id.
        ''' </summary>
        Public Function GetStockArticles(stock As Integer) As IList(Of Models.Sales.Article) Implements Models.Sales.Repositories.IArticlesRepository.GetStockArticles
            Dim articles = GetArticles(Function(x) x.BestandId = stock)
            HandleLocalChanges(articles, Function(x) x.Id, Function(x) x.Stock = stock)
            Return articles
        End Function
        ''' <summary>
        ''' Taking an Expression rather than a Func lets the provider translate the filter instead
        ''' of loading every row first.
        ''' </summary>
        Private Function GetArticles(query As Expression(Of Func(Of Lorvator.DataModels.HumanResources.ZeitraumUmsätzeArtikel, Boolean))) As List(Of Models.Sales.Article)
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly
                ' The inner GetArticles materializes with ToList, which has to happen before the
                ' Using block disposes the context.
                Return GetArticles(context, query)
            End Using
        End Function
        Private Function GetArticles(context As Lorvator.DataModels.HumanResources.Entities, query As Expression(Of Func(Of Lorvator.DataModels.HumanResources.ZeitraumUmsätzeArtikel, Boolean))) As List(Of Models.Sales.Article)
            ' ImportArtikelUID becomes the model's Id, which Save* use as the row key. ArtikelId
            ' becomes Number and is not used as a key.
            Return (From article In context.ZeitraumUmsätzeArtikelSet.Where(query)
                    Select New Models.Sales.Article With {.ArticleGroupId = article.WarengruppeId, .ChangedAt = article.GeändertAm, .Id = article.ImportArtikelUID, .MainGroupId = article.HauptgruppeId, .Name = article.Bezeichnung, .Number = article.ArtikelId, .Shortname = article.Kürzel, .SortId = article.SortId, .Stock = article.BestandId, .TaxInHouse = article.MwStImHaus, .TaxOutOfHouse = article.MwStAusserHaus}).ToList
        End Function
        Public Overloads Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            ' Order is added, changed, then deleted; each step is skipped when its list is empty.
            If _added.Count > 0 Then SaveAdded(context)
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)
        End Sub
        Private Sub SaveAdded(context As Lorvator.DataModels.HumanResources.Entities)
            ' Uses the same field mapping as the read projection, reversed, so a saved article
            ' reads back unchanged.
            context.ZeitraumUmsätzeArtikelSet.AddRange(_added.Select(Function(article) New Lorvator.DataModels.HumanResources.ZeitraumUmsätzeArtikel With {.ArtikelId = article.Number, .BestandId = article.Stock, .Bezeichnung = article.Name, .GeändertAm = article.ChangedAt, .HauptgruppeId = article.MainGroupId, .ImportArtikelUID = article.Id, .Kürzel = article.Shortname, .MwStAusserHaus = article.TaxOutOfHouse, .MwStImHaus = article.TaxInHouse, .SortId = article.SortId, .WarengruppeId = article.ArticleGroupId}))
        End Sub
        Private Sub SaveChanged(context As Lorvator.DataModels.HumanResources.Entities)
            Dim iDs = _changed.Select(Function(x) x.Id)
            ' Loads every changed row in one Contains query. ToDictionary throws if two rows share
            ' an ImportArtikelUID.
            Dim timesheets = context.ZeitraumUmsätzeArtikelSet.Where(Function(x) iDs.Contains(x.ImportArtikelUID)).ToDictionary(Function(x) x.ImportArtikelUID, Function(x) x)
            Dim found As Lorvator.DataModels.HumanResources.ZeitraumUmsätzeArtikel = Nothing
            For Each article In _changed
                ' A changed article with no matching row is silently skipped rather than inserted.
                If timesheets.TryGetValue(article.Id, found) Then
                    found.ArtikelId = article.Number
                    found.BestandId = article.Stock
                    found.Bezeichnung = article.Name
                    found.GeändertAm = article.ChangedAt
                    found.HauptgruppeId = article.MainGroupId
                    found.ImportArtikelUID = article.Id
                    found.Kürzel = article.Shortname
                    found.MwStAusserHaus = article.TaxOutOfHouse
                    found.MwStImHaus = article.TaxInHouse
                    found.SortId = article.SortId
                    found.WarengruppeId = article.ArticleGroupId
                End If
            Next
        End Sub
        Private Sub SaveDeleted(context As Lorvator.DataModels.HumanResources.Entities)
            Dim iDs = _deleted.Select(Function(x) x.Id)
            ' Rows are loaded before removal. Ids that are no longer in the table simply match
            ' nothing.
            context.ZeitraumUmsätzeArtikelSet.RemoveRange(context.ZeitraumUmsätzeArtikelSet.Where(Function(x) iDs.Contains(x.ImportArtikelUID)).ToList)
        End Sub
    End Class
End Namespace
