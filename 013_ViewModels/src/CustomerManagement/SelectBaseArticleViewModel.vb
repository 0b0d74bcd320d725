' Loads base articles from a repository on a background task, sorts them and exposes them with a
' current selection for binding. Assigning Articles also moves the selection to the first item or
' clears it. LoadArticlesAsync and EditBaseArticlesAsync share one load path, the latter only
' after the edit command returns True. Both set IsBusy while working and pass errors to the
' optional exception handler.
Imports Models.CustomerManagement
Imports ViewModels.CustomerManagement.DataAccess
Imports ViewModels.Services

Namespace CustomerManagement
	Partial Public Class SelectBaseArticleViewModel
		Inherits ViewModelBase

		Private ReadOnly _repository As IBaseArticlesRepository
		Private ReadOnly _exceptionHandler As IExceptionHandler
		Private _articles As IEnumerable(Of BaseArticle)
		Private _selectedArticle As BaseArticle
		Private ReadOnly _editArticlesCommand As IEditBaseArticlesCommand
		Public Property Articles As IEnumerable(Of BaseArticle)
			Get
				Return _articles
			End Get
			Set
				' A reference to the same collection is ignored, so no notifications are raised
				' and the selection is kept.
				If Object.Equals(_articles, Value) Then Exit Property
				_articles = Value
				OnPropertyChanged(NameOf(Articles))

				If Value IsNot Nothing Then
					' An empty list gives Nothing here, so IsArticleSelected becomes False.
					SelectedArticle = Value.FirstOrDefault()
				Else
					SelectedArticle = Nothing
				End If
			End Set
		End Property
		Public Property SelectedArticle As BaseArticle
			Get
				Return _selectedArticle
			End Get
			Set
				If Object.Equals(_selectedArticle, Value) Then Exit Property
				_selectedArticle = Value
				OnPropertyChanged(NameOf(SelectedArticle))
				' IsArticleSelected is derived from _selectedArticle, so it is announced together
				' with it.
				OnPropertyChanged(NameOf(IsArticleSelected))
			End Set
		End Property
		Public ReadOnly Property IsArticleSelected As Boolean
			Get
				Return _selectedArticle IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' The command stays disabled when the constructor received no edit command.
		''' </summary>
		Public ReadOnly Property EditBaseArticlesCommand As DelegatedCommand = New DelegatedCommand(Async Sub() Await EditBaseArticlesAsync(), Function() _editArticlesCommand IsNot Nothing)

		Private Function GetArticles() As IEnumerable(Of BaseArticle)
			Dim articles = _repository.GetArticles()
			' Ties on SortId are ordered by Name. ToList runs the query inside the background
			' task.
			Return articles.OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList()
		End Function

		Sub New(repository As IBaseArticlesRepository, exceptionHandler As IExceptionHandler, editBaseArticlesCommand As IEditBaseArticlesCommand)
			' Only the repository is required. The handler and the edit command may be Nothing and
			' are checked where they are used.
			If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
			_repository = repository
			_exceptionHandler = exceptionHandler
			_editArticlesCommand = editBaseArticlesCommand
		End Sub

		Public Async Function EditBaseArticlesAsync() As Task
			' A missing edit command counts as False, so nothing is reloaded.
			If Not If(_editArticlesCommand?.EditBaseArticles(), False) Then Return
			Try
				IsBusy = True
				Articles = Await Task.Factory.StartNew(Function() GetArticles())
			Catch ex As Exception
				' Without a handler, the exception stops here and Articles keeps its previous
				' value.
				_exceptionHandler?.HandleException("Fehler beim Laden der Basisartikel", ex, NameOf(EditBaseArticlesAsync))
			Finally
				' IsBusy is reset after both success and failure.
				IsBusy = False
			End Try
		End Function

		Public Async Function LoadArticlesAsync() As Task
			Try
				IsBusy = True
				Articles = Await Task.Factory.StartNew(Function() GetArticles())
			Catch ex As Exception
				_exceptionHandler?.HandleException("Fehler beim Laden der Basisartikel", ex, NameOf(LoadArticlesAsync))
			Finally
				IsBusy = False
			End Try
		End Function

	End Class
End Namespace
