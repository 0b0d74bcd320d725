' Two view models back an editor for base lookup data, each composing child editors and joining
' their autosave. EditBaseTypesViewModel holds editors for states, types and category groups and
' registers itself as listener on each, so a child's save request reaches SaveChanges and moves on
' up through the base class. It offers fixed lists of enum kinds with display names, and changing
' a selected kind reloads the matching child editor. InitializeAsync must be awaited after
' construction, since the setters never fire for the default selections.
' EditCategoryGroupViewModel composes category and group editors the same way and loads groups for
' the group kind mapped from the category kind.
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Solrotro
Imports ViewModels.Common
Imports ViewModels.Services

Namespace Solrotro.Administration

  Public Class EditBaseTypesViewModel
    Inherits AutoSaveViewModelBase
    Implements IAutoSaveListener

    ''' <summary>
    ''' The kinds offered: the default selections below and those Solrotro's task board and meta
    ''' data editor work with.
    ''' </summary>
    Private Shared _teamworkStateTypes As StatuswerteTypen() = {StatuswerteTypen.Kategorie, StatuswerteTypen.Aufgaben, StatuswerteTypen.Customer, StatuswerteTypen.Sales, StatuswerteTypen.Request, StatuswerteTypen.Terminated}
    Private Shared _teamworkTypeTypes As TypTypen() = {TypTypen.Fortbildung, TypTypen.Allgemein, TypTypen.Project, TypTypen.Activity, TypTypen.Issue, TypTypen.Lead}
    Private Shared _teamworkCategoryTypes As KategorieTypen() = {KategorieTypen.Teilnehmernummer, KategorieTypen.Sprint, KategorieTypen.Project, KategorieTypen.Activity, KategorieTypen.Issue, KategorieTypen.Sales, KategorieTypen.Campaign, KategorieTypen.Presales}

    Private _EditStatesViewModel As EditStatesViewModel
    Private _EditTypesViewModel As EditTypesViewModel
    Private _EditCategoryGroupsViewModel As EditCategoryGroupViewModel
    Private _repository As ISolrotroUnitOfWork
    Private _services As IServicesFactory

    Public Sub New(ByVal repository As ISolrotroUnitOfWork, viewmodelsFactory As ISolrotroViewModelsFactory, Optional services As IServicesFactory = Nothing)
      _repository = Me.ArgumentNull(repository, Nothing, ".ctor")
      Me.ArgumentNull(viewmodelsFactory, Nothing, ".ctor")
      ' Services are optional and may stay Nothing; the name lambdas below cope with that through
      ' null-conditional calls.
      _services = services

      ' Each child gets this instance as listener, which lets its autosave call SaveChanges here.
      _EditStatesViewModel = viewmodelsFactory.GetEditStatesViewModel()
      EditStatesViewModel.AddListener(Me)
      _EditTypesViewModel = viewmodelsFactory.GetEditTypesViewModel()
      EditTypesViewModel.AddListener(Me)
      _EditCategoryGroupsViewModel = viewmodelsFactory.GetEditCategoryGroupsViewModel()
      EditCategoryGroupsViewModel.AddListener(Me)


      ' The lambdas read the _services field when CreateList calls them; if services or its enum
      ' name service is Nothing, the name passed on is Nothing instead of an exception.
      _StateTypes = NameValuePair(Of StatuswerteTypen).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s), _teamworkStateTypes.ToList)
      _TypeTypes = NameValuePair(Of TypTypen).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s), _teamworkTypeTypes.ToList)
      _CategoryTypes = NameValuePair(Of KategorieTypen).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s), _teamworkCategoryTypes.ToList)
    End Sub

    ''' <summary>
    ''' Called by a child editor; forwarding to the base class lets this view model's own listeners
    ''' save in turn.
    ''' </summary>
    Public Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
      MyBase.OnSaveChanges()
    End Sub

    Public ReadOnly Property EditStatesViewModel As EditStatesViewModel
      Get
        Return _EditStatesViewModel
      End Get
    End Property

    Public ReadOnly Property EditTypesViewModel As EditTypesViewModel
      Get
        Return _EditTypesViewModel
      End Get
    End Property

    Public ReadOnly Property EditCategoryGroupsViewModel As EditCategoryGroupViewModel
      Get
        Return _EditCategoryGroupsViewModel
      End Get
    End Property


    Private _StateTypes As List(Of NameValuePair(Of StatuswerteTypen))

    Public ReadOnly Property StateTypes As List(Of NameValuePair(Of StatuswerteTypen))
      Get
        Return _StateTypes
      End Get
    End Property

    ''' <summary>
    ''' The default equals the first offered kind; because the setter only reloads on a change, this
    ''' kind is first loaded by InitializeAsync.
    ''' </summary>
    Private _selectedStateType As StatuswerteTypen = StatuswerteTypen.Kategorie
    Public Property SelectedStateTyp() As StatuswerteTypen
      Get
        Return _selectedStateType
      End Get
      Set(ByVal value As StatuswerteTypen)
        ' Assigning the current value raises no notification and starts no reload.
        If Not _selectedStateType = value Then
          _selectedStateType = value
          MyBase.OnPropertyChanged("SelectedStateTyp")
          TryLoadStatesAsync()
        End If
      End Set
    End Property
    ''' <summary>
    ''' Async Sub lets the setter start the load without awaiting it, so the setter returns before
    ''' the states editor holds the new data.
    ''' </summary>
    Private Async Sub TryLoadStatesAsync()
      Await EditStatesViewModel.LoadDataAsync(Nothing, SelectedStateTyp)
    End Sub


    Private _TypeTypes As List(Of NameValuePair(Of TypTypen))

    Public ReadOnly Property TypeTypes As List(Of NameValuePair(Of TypTypen))
      Get
        Return _TypeTypes
      End Get
    End Property

    ''' <summary>
    ''' Defaults to the first entry of _teamworkTypeTypes, loaded by InitializeAsync and not by the
    ''' setter.
    ''' </summary>
    Private _selectedTypeType As TypTypen = TypTypen.Fortbildung
    Public Property SelectedTypeType() As TypTypen
      Get
        Return _selectedTypeType
      End Get
      Set(ByVal value As TypTypen)
        If Not _selectedTypeType = value Then
          _selectedTypeType = value
          MyBase.OnPropertyChanged("SelectedTypeType")
          TryLoadTypesAsync()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Reads SelectedTypeType when the load starts, so it always uses the value just stored by the
    ''' setter.
    ''' </summary>
    Private Async Sub TryLoadTypesAsync()
      Await EditTypesViewModel.LoadDataAsync(Nothing, SelectedTypeType)
    End Sub

    Private _CategoryTypes As List(Of NameValuePair(Of KategorieTypen))

    Public ReadOnly Property CategoryTypes As List(Of NameValuePair(Of KategorieTypen))
      Get
        Return _CategoryTypes
      End Get
    End Property

    ''' <summary>
    ''' Defaults to the first entry of _teamworkCategoryTypes, loaded by InitializeAsync.
    ''' </summary>
    Private _selectedCategoryTyp As KategorieTypen = KategorieTypen.Teilnehmernummer
    Public Property SelectedCategoryTyp() As KategorieTypen
      Get
        Return _selectedCategoryTyp
      End Get
      Set(ByVal value As KategorieTypen)
        If Not _selectedCategoryTyp = value Then
          _selectedCategoryTyp = value
          MyBase.OnPropertyChanged("SelectedCategoryTyp")
          TryLoadCategoryGroupsAsync()
        End If
      End Set
    End Property
    ''' <summary>
    ''' The category group editor takes only the kind; it derives the group kind itself.
    ''' </summary>
    Private Async Sub TryLoadCategoryGroupsAsync()
      Await EditCategoryGroupsViewModel.LoadDataAsync(SelectedCategoryTyp)
    End Sub

    ''' <summary>
    ''' Loads the three editors one after another for the current selections; each load finishes
    ''' before the next starts.
    ''' </summary>
    Public Async Function InitializeAsync() As Task
      Await EditStatesViewModel.LoadDataAsync(Nothing, SelectedStateTyp)
      Await EditTypesViewModel.LoadDataAsync(Nothing, SelectedTypeType)
      Await EditCategoryGroupsViewModel.LoadDataAsync(SelectedCategoryTyp)
    End Function

  End Class

  ''' <summary>
  ''' Pairs a category editor with a group editor and passes autosave requests from both to its own
  ''' listeners.
  ''' </summary>
  Public Class EditCategoryGroupViewModel
    Inherits AutoSaveViewModelBase
    Implements IAutoSaveListener


    Private _EditCategories As EditCategoriesViewModel
    Private _EditGroups As EditGroupsViewModel

    Public Sub New(viewmodelsFactory As ISolrotroViewModelsFactory)
      Me.ArgumentNull(viewmodelsFactory, Nothing, ".ctor")

      _EditCategories = viewmodelsFactory.GetEditCategoriesViewModel()
      EditCategories.AddListener(Me)
      _EditGroups = viewmodelsFactory.GetEditGroupsViewModel()
      EditGroups.AddListener(Me)

      ' A category added in the category editor goes straight to the group editor's handler, so
      ' the group editor learns of it without this class in between.
      AddHandler EditCategories.CategoryAdded, AddressOf EditGroups.HandleCategoryAdded
    End Sub

    Public Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
      MyBase.OnSaveChanges()
    End Sub

    Public ReadOnly Property EditCategories As EditCategoriesViewModel
      Get
        Return _EditCategories
      End Get
    End Property

    Public ReadOnly Property EditGroups As EditGroupsViewModel
      Get
        Return _EditGroups
      End Get
    End Property

    ''' <summary>
    ''' Categories of the given kind load first; the groups then load for the group kind that
    ''' GetCategoryGroupTyp maps from that category kind.
    ''' </summary>
    Public Async Function LoadDataAsync(typ As KategorieTypen) As Task
      Await EditCategories.LoadDataAsync(Nothing, typ)
      Await EditGroups.LoadDataAsync(HumanResourcesEnums.EnumToEnumAssignments.CategoryGroups.GetCategoryGroupTyp(typ))
    End Function

  End Class
End Namespace
