' Edits the categories of one category type: it loads them from the repository on a worker thread,
' exposes the selected category's fields as bindable properties, and sends every edit back through
' the repository. Each field edit, creation and deletion marks the category in the repository,
' sets HasChanges and calls OnSaveChanges from the auto-save base class. SelectedCategory decides
' which category the Category* properties read and write. With nothing selected, those properties
' return defaults and ignore writes. LoadDataAsync can replace the type given to the constructor,
' and new categories take whichever type is current.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models.Common

Namespace Common
Public Class EditCategoriesViewModel
    Inherits AutoSaveViewModelBase

    Private _repository As ICategoriesRepository
    Private _categoryType As KategorieTypen
    Private _exceptionHandler As Services.IExceptionHandler
    Private _localizationService As Services.IViewModelStringsService


    ''' <summary>
    ''' Only the repository is required. The exception handler and the localization service may be
    ''' Nothing, because LoadDataAsync calls them through null-conditional access.
    ''' </summary>
    Sub New(repository As ICategoriesRepository, type As HumanResourcesEnums.KategorieTypen, exceptionHandler As Services.IExceptionHandler, localizationService As Services.IViewModelStringsService)

        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _categoryType = type
        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
    End Sub

    Private _categories As New ObservableCollection(Of Category)

    Public Property Categories As ObservableCollection(Of Category)
        Get
            Return _categories
        End Get
        Private Set(value As ObservableCollection(Of Category))
            ' ObservableCollection compares by reference here, so assigning any new collection
            ' instance raises the notification.
            If Object.Equals(_categories, value) Then Return
            _categories = value
            OnPropertyChanged(NameOf(Categories))
        End Set
    End Property

    Private _selectedCategory As Category
    Public Property SelectedCategory As Category
        Get
            Return _selectedCategory
        End Get
        Set(value As Category)
            If Object.Equals(_selectedCategory, value) Then Return
            _selectedCategory = value
            OnPropertyChanged(NameOf(SelectedCategory))
            ' Every Category* property reads from the selection. Without these notifications,
            ' bound fields would keep showing the previous category's values.
            OnPropertyChanged(NameOf(CategoryName))
            OnPropertyChanged(NameOf(CategoryShortName))
            OnPropertyChanged(NameOf(CategorySortId))
            OnPropertyChanged(NameOf(CategoryColor))
            OnPropertyChanged(NameOf(CategoryNote))
            ' Setting the selection to Nothing also clears IsCategorySelected.
            IsCategorySelected = Not (value Is Nothing)
        End Set
    End Property

    Public Property CategoryName As String
        Get
            Return _selectedCategory?.Name
        End Get
        Set(value As String)
            ' Writes are dropped when nothing is selected or the value is unchanged, so rebinding
            ' the same value does not mark the category as changed or trigger a save.
            If _selectedCategory Is Nothing OrElse String.Equals(_selectedCategory.Name, value) Then Return
            _selectedCategory.Name = value
            OnCategoryChanged()
        End Set
    End Property

    Public Property CategoryShortName As String
        Get
            Return _selectedCategory?.ShortName
        End Get
        Set(value As String)
            If _selectedCategory Is Nothing OrElse String.Equals(_selectedCategory.ShortName, value) Then Return
            _selectedCategory.ShortName = value
            OnCategoryChanged()
        End Set
    End Property

    Public Property CategorySortId As Integer
        Get
            ' Without a selection this reads 0. CategoryColor reads -1 in that case, the same
            ' value new categories get.
            Return If(_selectedCategory?.SortId, 0)
        End Get
        Set(value As Integer)
            If _selectedCategory Is Nothing OrElse _selectedCategory.SortId = value Then Return
            _selectedCategory.SortId = value
            OnCategoryChanged()
        End Set
    End Property

    Public Property CategoryColor As Integer
        Get
            Return If(_selectedCategory?.Color, -1)
        End Get
        Set(value As Integer)
            If _selectedCategory Is Nothing OrElse _selectedCategory.Color = value Then Return
            _selectedCategory.Color = value
            OnCategoryChanged()
        End Set
    End Property

    Public Property CategoryNote As String
        Get
            Return _selectedCategory?.Note
        End Get
        Set(value As String)
            If _selectedCategory Is Nothing OrElse String.Equals(_selectedCategory.Note, value) Then Return
            _selectedCategory.Note = value
            OnCategoryChanged()
        End Set
    End Property

    Private _isCategorySelected As Boolean

    Public Property IsCategorySelected As Boolean
        Get
            Return _isCategorySelected
        End Get
        Private Set(value As Boolean)

            If _isCategorySelected <> value Then
                _isCategorySelected = value
                OnPropertyChanged(NameOf(IsCategorySelected))
            End If
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the calling setter's name, so the CategoryName setter raises
    ''' PropertyChanged for "CategoryName" only after the change has been marked and the save
    ''' triggered.
    ''' </summary>
    Private Sub OnCategoryChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        _repository.MarkAsChanged(_selectedCategory)
        HasChanges = True
        OnSaveChanges()
        OnPropertyChanged(propertyName)
    End Sub

    Public Event CategoryAdded(sender As Object, newCategory As Category)

    Private Sub OnCategoryAdded(newCategory As Category)
        RaiseEvent CategoryAdded(Me, newCategory)
    End Sub

    Public Sub CreateNewCategoryAsync()
        ' The new category sorts after all others. With SortIds 1, 4 and 2 it gets 5; with an
        ' empty list it gets 1.
        Dim newSortId As Integer = If(_categories Is Nothing OrElse _categories.Count = 0, 1, _categories.Max(Function(x) x.SortId) + 1)
        Dim newCategory As New Category() With {
            .Name = "Neue Kategorie",
            .Color = -1,
            .ShortName = "NK",
            .SortId = newSortId,
            .Type = _categoryType,
            .CategoryUID = Guid.NewGuid()
        }
        ' The repository receives the category and a save is triggered before subscribers see
        ' CategoryAdded and before it appears in the list.
        _repository.Add(newCategory)
        HasChanges = True
        OnSaveChanges()
        OnCategoryAdded(newCategory)
        _categories.Add(newCategory)
        ' The category is added to the list before it is selected, so the selection is always an
        ' item of the list.
        SelectedCategory = newCategory
    End Sub

    Public Sub DeleteSelectedCategory()
        If _selectedCategory Is Nothing Then Return
        Dim deletedCategory = _selectedCategory
        ' Deletion only flags the category and marks it changed in the repository. It is removed
        ' from the local list but not from the repository.
        deletedCategory.IsDeleted = True
        _repository.MarkAsChanged(deletedCategory)
        HasChanges = True
        OnSaveChanges()
        _categories.Remove(deletedCategory)
        If Object.Equals(_selectedCategory, deletedCategory) Then
            ' The selection moves to the first remaining category, or to Nothing when the list is
            ' now empty.
            SelectedCategory = _categories.FirstOrDefault()
        End If
    End Sub

    Public Async Function LoadDataAsync(categoryId As System.Guid?, Optional categoryTyp As HumanResourcesEnums.KategorieTypen? = Nothing) As Task
        Try
            IsBusy = True
            ' A given type replaces the current one for this load and for later creations; Nothing
            ' keeps the current type.
            _categoryType = If(categoryTyp, _categoryType)
            ' GetCategories runs on the thread pool. The ordering by SortId, then Name, is
            ' deferred and is enumerated when the collection is built on the next line.
            Dim loadedCategories = Await Task.Run(Function() _repository.GetCategories(_categoryType, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name))
            Categories = New ObservableCollection(Of Category)(loadedCategories)
            If categoryId.HasValue Then
                Dim foundCategory = _categories.FirstOrDefault(Function(x) x.CategoryUID = categoryId.Value)
                ' If the id is not found, the previous selection is kept.
                SelectedCategory = If(foundCategory, _selectedCategory)
            End If
        Catch ex As Exception
            ' Load errors are reported with a localized message rather than rethrown. When no
            ' handler is given they are swallowed, and Finally still clears IsBusy.
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingCategories, ex, NameOf(LoadDataAsync))
        Finally
            IsBusy = False
        End Try
    End Function


End Class
End Namespace
