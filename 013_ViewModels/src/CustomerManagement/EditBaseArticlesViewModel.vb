' Edits a list of base articles that a repository loads and saves, for binding from a view.
' Loading replaces the collection and selects its first item. The edit properties read and write
' fields of the selected article through one shared reference. Each real change is reported to the
' repository and sets the unsaved flag, which in turn decides whether the save command may run.
' Saving writes all reported changes and then clears that flag.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Models.CustomerManagement
Imports ViewModels.CustomerManagement.DataAccess
Imports ViewModels.Services

Namespace CustomerManagement

    Public Class EditBaseArticlesViewModel
        Inherits ViewModelBase


        '------------------------------------------------

        Private ReadOnly _repository As IBaseArticlesRepository
        ''' <summary>
        ''' Optional: it is not null-checked, and every use goes through ?., so with Nothing the
        ''' errors caught in the try blocks are dropped without any report.
        ''' </summary>
        Private ReadOnly _exceptionHandler As IExceptionHandler


        Public Sub New(repository As IBaseArticlesRepository, exceptionHandler As IExceptionHandler)
            ' The create command can always run. CreateNewArticle itself does nothing until
            ' Articles has been set.
            _CreateCommand = New DelegatedCommand(AddressOf CreateNewArticle, Function() True)
            ' The save command's condition reads HasUnsavedChanges, whose setter asks the command
            ' to re-check it. The Async Sub lambda is not awaited by the command, so
            ' SaveChangesAsync has to catch its own errors.
            _SaveCommand = New DelegatedCommand(Async Sub() Await SaveChangesAsync(), Function() Me.HasUnsavedChanges)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            Me._repository = repository
            Me._exceptionHandler = exceptionHandler
        End Sub


        '------------------------------------------------

        Private _articles As ObservableCollection(Of BaseArticle)

        Public Property Articles As ObservableCollection(Of BaseArticle)
            Get
                Return _articles
            End Get
            Set(value As ObservableCollection(Of BaseArticle))
                If Equals(_articles, value) = False Then
                    _articles = value
                    OnPropertyChanged()
                    ' Replacing the list moves the selection to its first item, or to Nothing for
                    ' an empty or missing list. That in turn refreshes every article edit
                    ' property.
                    Me.SelectedArticle = If(value IsNot Nothing, value.FirstOrDefault(), Nothing)
                End If
            End Set
        End Property

        Private _selectedArticle As BaseArticle

        Public Property SelectedArticle As BaseArticle
            Get
                Return _selectedArticle
            End Get
            Set(value As BaseArticle)
                ' The Article* properties and IsArticleSelected have no fields of their own and
                ' read through _selectedArticle. A change of selection must therefore raise their
                ' notifications here, or bound controls keep showing the previous article.
                If Equals(_selectedArticle, value) = False Then
                    _selectedArticle = value
                    OnPropertyChanged()

                    ' Update selected article attributes
                    OnPropertyChanged(NameOf(ArticleCurrent))
                    OnPropertyChanged(NameOf(ArticleDongleCode))
                    OnPropertyChanged(NameOf(ArticleId))
                    OnPropertyChanged(NameOf(ArticleName))
                    OnPropertyChanged(NameOf(ArticleSortId))
                    OnPropertyChanged(NameOf(IsArticleSelected))
                End If
            End Set
        End Property

        Public Property ArticleCurrent As Integer
            Get
                ' With no selection the getters return 0 (or Nothing for the name), and the
                ' setters ignore the value. An edit made with nothing selected is lost rather than
                ' marked as changed.
                Return If(_selectedArticle?.CurrentState, 0)
            End Get
            Set(value As Integer)
                If _selectedArticle IsNot Nothing AndAlso _selectedArticle.CurrentState <> value Then
                    _selectedArticle.CurrentState = value
                    OnArticleChanged()
                End If
            End Set
        End Property

        Public Property ArticleDongleCode As Integer
            Get
                Return If(_selectedArticle?.DongleUserCode, 0)
            End Get
            Set(value As Integer)
                If _selectedArticle IsNot Nothing AndAlso _selectedArticle.DongleUserCode <> value Then
                    _selectedArticle.DongleUserCode = value
                    OnArticleChanged()
                End If
            End Set
        End Property

        Public Property ArticleId As Integer
            Get
                Return If(_selectedArticle?.ArticleId, 0)
            End Get
            Set(value As Integer)
                If _selectedArticle IsNot Nothing AndAlso _selectedArticle.ArticleId <> value Then
                    _selectedArticle.ArticleId = value
                    OnArticleChanged()
                End If
            End Set
        End Property

        Public Property ArticleName As String
            Get
                Return _selectedArticle?.Name
            End Get
            Set(value As String)
                ' The name goes through GetCuttedString with 100 before the comparison, so the
                ' comparison and the stored name both use that result, not the raw input.
                value = GetCuttedString(value, 100)

                If _selectedArticle IsNot Nothing AndAlso String.Equals(_selectedArticle.Name, value) = False Then
                    _selectedArticle.Name = value
                    OnArticleChanged()
                End If
            End Set
        End Property

        Public Property ArticleSortId As Integer
            Get
                Return If(_selectedArticle?.SortId, 0)
            End Get
            Set(value As Integer)
                If _selectedArticle IsNot Nothing AndAlso _selectedArticle.SortId <> value Then
                    _selectedArticle.SortId = value
                    OnArticleChanged()
                End If
            End Set
        End Property


        ' Derived from SelectedArticle
        Public ReadOnly Property IsArticleSelected As Boolean
            Get
                Return Me._selectedArticle IsNot Nothing
            End Get
        End Property


        ''' <summary>
        ''' CallerMemberName supplies the calling setter's name, for example "ArticleSortId", so the
        ''' right property is notified. The article is registered with the repository so that
        ''' SaveChanges includes it.
        ''' </summary>
        Private Sub OnArticleChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            _repository.MarkAsChanged(_selectedArticle)
            Me.OnPropertyChanged(propertyName)
            Me.HasUnsavedChanges = True
        End Sub


        '------------------------------------------------

        Private ReadOnly _CreateCommand As DelegatedCommand

        Public ReadOnly Property CreateCommand As DelegatedCommand
            Get
                Return Me._CreateCommand
            End Get
        End Property

        Public Sub CreateNewArticle()
            Try
                If Me._articles Is Nothing Then Return
                Dim newId As Integer
                If Me._articles.Count <> 0 Then
                    ' The next number is one more than the highest SortId, not a count. For
                    ' example, SortIds 1, 3 and 7 give 8. That number becomes both the ArticleId
                    ' and the SortId of the new article.
                    newId = Me._articles.Max(Function(x) x.SortId) + 1
                Else
                    newId = 1
                End If
                Dim newArticle As New BaseArticle With {.ArticleId = newId, .ArticleUID = Guid.NewGuid(), .Name = "Neuer Artikel", .SortId = newId}
                ' The article goes to the repository before it joins the bound list. Selecting it
                ' last makes the new row current and fills the edit properties from it.
                _repository.Add(newArticle)
                _articles.Add(newArticle)
                Me.HasUnsavedChanges = True
                Me.SelectedArticle = newArticle
            Catch ex As Exception
                _exceptionHandler?.HandleException("Fehler beim Erstellen des neuen Basisartikels", ex, "CreateNewArticle")
            End Try
        End Sub


        '------------------------------------------------

        Private _hasUnsavedChanges As Boolean

        Public Property HasUnsavedChanges As Boolean
            Get
                Return _hasUnsavedChanges
            End Get
            Set(value As Boolean)
                ' Only an actual change raises the notification and asks SaveCommand to re-check
                ' its condition. Repeated edits therefore do not flood the UI.
                If _hasUnsavedChanges <> value Then
                    _hasUnsavedChanges = value
                    OnPropertyChanged()
                    SaveCommand.ConditionsChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' This becomes true after the first successful save and is not set back in this class. It
        ''' can only be set from inside the class.
        ''' </summary>
        Private _hasSavedChanges As Boolean

        Public Property HasSavedChanges As Boolean
            Get
                Return _hasSavedChanges
            End Get
            Private Set(value As Boolean)
                If _hasSavedChanges <> value Then
                    _hasSavedChanges = value
                    OnPropertyChanged()
                End If
            End Set
        End Property


        Private ReadOnly _SaveCommand As DelegatedCommand

        Public ReadOnly Property SaveCommand As DelegatedCommand
            Get
                Return Me._SaveCommand
            End Get
        End Property


        '------------------------------------------------

        Public Async Function LoadBaseArticlesAsync() As Task
            Try
                ' IsBusy is reset in Finally, so a failed load or save does not leave the view
                ' busy. The repository read runs on a separate task. The result, ordered by SortId
                ' and then by Name, is assigned to Articles once the await completes.
                IsBusy = True

                ' Load from repository
                Me.Articles = Await Task.Factory.StartNew(Function() New ObservableCollection(Of BaseArticle)(_repository.GetArticles().OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name)))

            Catch ex As Exception
                _exceptionHandler?.HandleException("Fehler beim Laden der Basisartikel", ex, "LoadBaseArticlesAsync")
            Finally
                IsBusy = False
            End Try

        End Function

        Public Async Function SaveChangesAsync() As Task
            Try
                IsBusy = True

                ' Save to repository
                Await Task.Factory.StartNew(Sub() _repository.SaveChanges())

                ' These flags change only when SaveChanges returns without an exception. After a
                ' failure HasUnsavedChanges stays true and the save command stays enabled for
                ' another try.
                Me.HasSavedChanges = True
                Me.HasUnsavedChanges = False

            Catch ex As Exception
                _exceptionHandler?.HandleException("Fehler beim Speichern der Basisartikel", ex, "SaveChangesAsync")
            Finally
                IsBusy = False
            End Try

        End Function

    End Class

End Namespace
