' Keeps base-article additions and edits in memory until they are written to the database in one
' pass. Each read opens a fresh read-only context from the factory and projects stored rows into
' BaseArticle objects. Pending edits and additions are laid over those rows, so callers see
' unsaved state. SaveChanges copies edited values onto tracked rows found by UID, inserts the new
' rows, commits once and then empties both buffers.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports ViewModels.CustomerManagement.DataAccess

Namespace CustomerManagement

	Public Class BaseArticlesRepository
		Implements IBaseArticlesRepository

		''' <summary>
		''' Invoked once per read or save, and that context is disposed when the call ends.
		''' </summary>
		Private _contextFactory As Func(Of Entities)

		''' <summary>
		''' Entries wait here until SaveChanges; whether two articles count as duplicates depends on
		''' BaseArticle's equality.
		''' </summary>
		Private _changedArticles As New HashSet(Of BaseArticle)
		Private _newArticles As New HashSet(Of BaseArticle)

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

			_contextFactory = contextFactory
		End Sub

		Public Sub Add(article As BaseArticle) Implements IBaseArticlesRepository.Add
			If article Is Nothing Then Return
			If Not _newArticles.Contains(article) Then _newArticles.Add(article)
		End Sub

		Public Sub MarkAsChanged(article As BaseArticle) Implements IBaseArticlesRepository.MarkAsChanged
			If article Is Nothing Then Return
			If Not _changedArticles.Contains(article) Then _changedArticles.Add(article)
		End Sub

		Public Function GetArticle(id As Guid) As BaseArticle Implements IBaseArticlesRepository.GetArticle
			' Pending objects take precedence over the database, so an unsaved edit is returned as
			' it is; changed articles come before new ones in the union.
			Dim customer = _changedArticles.Union(_newArticles).Where(Function(x) x.ArticleUID = id).FirstOrDefault()
			If customer IsNot Nothing Then Return customer

			Using context = _contextFactory()
				context.SetAsReadOnly()
				Return GetArticles(context).FirstOrDefault(Function(x) x.ArticleUID = id)
			End Using
		End Function

		Public Function GetArticles() As IEnumerable(Of BaseArticle) Implements IBaseArticlesRepository.GetArticles
			Using context = _contextFactory()
				context.SetAsReadOnly()
				Dim articles As IEnumerable(Of BaseArticle)
				' Stored rows whose UID has a pending edit are dropped from the result, and the
				' edited object is appended in their place; new articles are appended without such
				' a filter.
				Dim changedIds = _changedArticles.Select(Function(x) x.ArticleUID).ToList()

				Dim baseArticles = GetArticles(context).Where(Function(x) Not changedIds.Contains(x.ArticleUID)).ToList()
				baseArticles.AddRange(_changedArticles.Union(_newArticles).Select(Function(x) x))
				articles = baseArticles

				Return articles
			End Using
		End Function

		''' <summary>
		''' The projection stays IQueryable, so a filter applied by the caller, such as the one in
		''' GetArticle, runs in the database.
		''' </summary>
		Private Function GetArticles(context As Entities) As IQueryable(Of BaseArticle)
			Return context.BasisartikelSet.
				Select(Function(x) New BaseArticle With {
					.ArticleId = x.ArtikelID,
					.ArticleUID = x.BasisArtikelUID,
					.CurrentState = x.Aktuell,
					.DongleUserCode = x.DongleUserCode,
					.Name = x.Bezeichnung,
					.SortId = x.SortID
				})
		End Function

		Public Sub SaveChanges() Implements IBaseArticlesRepository.SaveChanges
			Using context = _contextFactory.Invoke()
				' An explicitly opened connection stays open across the lookup query and the final
				' commit.
				context.Database.Connection.Open()

				SaveChangedArticles(context)
				SaveNewArticles(context)

				context.SaveChanges()

				' The buffers are cleared only after a successful commit; if SaveChanges throws,
				' pending items remain for another attempt.
				_changedArticles.Clear()
				_newArticles.Clear()
			End Using
		End Sub

		Private Sub SaveChangedArticles(context As Entities)
			Dim changedArticles = _changedArticles.Select(Function(x) x.ArticleUID)

			Dim baseArticles = context.BasisartikelSet.
				Where(Function(x) changedArticles.Contains(x.BasisArtikelUID)).
				ToDictionary(Function(x) x.BasisArtikelUID, Function(x) x)

			Dim article As Basisartikel = Nothing
			For Each changedArticle In _changedArticles
				' An edited article whose UID has no stored row is skipped without error.
				If baseArticles.TryGetValue(changedArticle.ArticleUID, article) Then
					article.Aktuell = changedArticle.CurrentState
					article.ArtikelID = changedArticle.ArticleId
					article.BasisArtikelUID = changedArticle.ArticleUID
					article.Bezeichnung = changedArticle.Name
					article.DongleUserCode = changedArticle.DongleUserCode
					article.SortID = changedArticle.SortId
				End If
			Next
		End Sub

		Private Sub SaveNewArticles(context As Entities)
			Dim newArticles = _newArticles.
				Select(Function(x) New Basisartikel() With {
				   .Aktuell = x.CurrentState,
				   .ArtikelID = x.ArticleId,
				   .BasisArtikelUID = x.ArticleUID,
				   .Bezeichnung = x.Name,
				   .DongleUserCode = x.DongleUserCode,
				   .SortID = x.SortId
			   })
			' The lazy projection runs here and creates one new entity for each buffered article.
			context.BasisartikelSet.AddRange(newArticles)
		End Sub

	End Class


End Namespace
