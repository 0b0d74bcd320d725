' Manages the groups of one group type and which categories each group contains, writing every
' edit straight into the selected group. LoadDataAsync fills the category cache for the category
' type mapped from the group type, then loads the groups sorted by SortId and Name. Selecting a
' group rebuilds Categories as Selectable wrappers, ticked from the group's category UIDs, and
' subscribes to each wrapper's IsSelectedChanged. Toggling a wrapper or setting a Group* property
' edits the selected group, marks it changed in the repository, sets HasChanges and calls
' OnSaveChanges. SaveDataAsync commits pending changes with SaveChanges on a worker task, and no
' category list exists until LoadDataAsync has filled the cache.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models.Common
Imports ViewModels.Services

Namespace Common
    Public Class EditGroupsViewModel
        Inherits AutoSaveViewModelBase

#Region "Fields"
        ''' <summary>
        ''' Decides which groups are loaded and which category type is fetched; LoadDataAsync may
        ''' replace it.
        ''' </summary>
        Private _type As GruppeTypen
        Private _repository As IGroupsRepository
        Private _categoriesRepository As ICategoriesRepository
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService
        Private _groups As ObservableCollection(Of Group) = New ObservableCollection(Of Group)()
        ''' <summary>
        ''' Stays Nothing until LoadDataAsync runs, and while it is Nothing both SetCategories and
        ''' HandleCategoryAdded leave Categories untouched.
        ''' </summary>
        Private _allCategories As IList(Of Category)
        ''' <summary>
        ''' Holds the wrappers whose IsSelectedChanged events are currently routed to
        ''' Category_IsSelectedChanged.
        ''' </summary>
        Private _categories As IEnumerable(Of Selectable(Of Category))
        Private _selectedGroup As Group
        Private _newGroups As New HashSet(Of Group)
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Repository and categories are required, but the exception handler and localization
        ''' service may be Nothing; in that case load and save failures are caught without any
        ''' report.
        ''' </summary>
        Public Sub New(repository As IGroupsRepository,
                       categories As ICategoriesRepository,
                       type As GruppeTypen,
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If categories Is Nothing Then Throw New ArgumentNullException(NameOf(categories))
            _repository = repository
            _categoriesRepository = categories
            _type = type
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
        End Sub
#End Region

#Region "Properties"
        Public Property Groups As ObservableCollection(Of Group)
            Get
                Return _groups
            End Get
            Private Set
                ' Raises the change notification only when a different collection instance is
                ' assigned, which LoadDataAsync does on every load.
                If Not Object.Equals(_groups, Value) Then
                    _groups = Value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Appends the new category to the cache and rebuilds the wrappers, so it appears in sort
        ''' order and is ticked according to the selected group; before the first load the
        ''' null-conditional add and SetCategories do nothing.
        ''' </summary>
        Public Sub HandleCategoryAdded(sender As Object, newCategory As Category)
            _allCategories?.Add(newCategory)
            SetCategories()
        End Sub

        Public Property Categories As IEnumerable(Of Selectable(Of Category))
            Get
                Return _categories
            End Get
            Set
                If Not Object.Equals(_categories, Value) Then
                    ' Old wrappers are unsubscribed before the swap so a discarded wrapper can no
                    ' longer change the group; SetCategories creates new wrapper instances each
                    ' time, so the equality check lets every rebuild through.
                    RemoveCategoryHandlers(_categories)
                    _categories = Value
                    AddCategoryHandlers(Value)
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private Sub AddCategoryHandlers(categories As IEnumerable(Of Selectable(Of Category)))
            If categories IsNot Nothing Then
                For Each category In categories
                    AddHandler category.IsSelectedChanged, AddressOf Category_IsSelectedChanged
                Next
            End If
        End Sub

        Private Sub RemoveCategoryHandlers(categories As IEnumerable(Of Selectable(Of Category)))
            If categories IsNot Nothing Then
                For Each category In categories
                    RemoveHandler category.IsSelectedChanged, AddressOf Category_IsSelectedChanged
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes into whichever group is selected when the event fires, so it expects a selected
        ''' group; it then follows the same mark, flag and save sequence as OnGroupChanged, without
        ''' raising a property notification.
        ''' </summary>
        Private Sub Category_IsSelectedChanged(sender As Selectable(Of Category))
            If sender.IsSelected Then
                _selectedGroup.Categories.Add(sender.SelectableObject.CategoryUID)
            Else
                _selectedGroup.Categories.Remove(sender.SelectableObject.CategoryUID)
            End If
            _repository.MarkAsChanged(_selectedGroup)
            HasChanges = True
            OnSaveChanges()
        End Sub

        Public Property SelectedGroup As Group
            Get
                Return _selectedGroup
            End Get
            Set(value As Group)
                ' Every Group* property reads from _selectedGroup, so all of them, plus
                ' IsGroupSelected, are notified together, and Categories is rebuilt so the ticks
                ' match the new group.
                If Not Object.Equals(_selectedGroup, value) Then
                    _selectedGroup = value
                    OnPropertyChanged()
                    OnPropertyChanged("GroupColor")
                    OnPropertyChanged("GroupIsOnlyForDefinedCategories")
                    OnPropertyChanged("GroupName")
                    OnPropertyChanged("GroupNote")
                    OnPropertyChanged("GroupShortName")
                    OnPropertyChanged("GroupSortId")
                    OnPropertyChanged("IsGroupSelected")
                    SetCategories()
                End If
            End Set
        End Property

        Public Property GroupColor As Integer
            Get
                ' Returns -1 when no group is selected, the same value CreateNewGroup gives a new
                ' group's Color.
                Return If(_selectedGroup?.Color, -1)
            End Get
            Set(value As Integer)
                If _selectedGroup IsNot Nothing AndAlso _selectedGroup.Color <> value Then
                    _selectedGroup.Color = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public Property GroupIsOnlyForDefinedCategories As Boolean
            Get
                Return If(_selectedGroup?.OnlyForDefinedCategories, False)
            End Get
            Set(value As Boolean)
                If _selectedGroup IsNot Nothing AndAlso _selectedGroup.OnlyForDefinedCategories <> value Then
                    _selectedGroup.OnlyForDefinedCategories = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public Property GroupName As String
            Get
                Return _selectedGroup?.Name
            End Get
            Set(value As String)
                ' The value passes through GetCuttedString with a limit of 50 before the
                ' comparison, so the check runs against the processed value and not the raw input.
                value = GetCuttedString(value, 50)
                If _selectedGroup IsNot Nothing AndAlso Not String.Equals(_selectedGroup.Name, value) Then
                    _selectedGroup.Name = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public Property GroupNote As String
            Get
                Return _selectedGroup?.Note
            End Get
            Set(value As String)
                ' The note has no length limit, and String.Equals compares ordinally, so Nothing
                ' and an empty string count as different and trigger a save.
                If _selectedGroup IsNot Nothing AndAlso Not String.Equals(_selectedGroup.Note, value) Then
                    _selectedGroup.Note = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public Property GroupShortName As String
            Get
                Return _selectedGroup?.ShortName
            End Get
            Set(value As String)
                ' Same handling as GroupName, with a limit of 10.
                value = GetCuttedString(value, 10)
                If _selectedGroup IsNot Nothing AndAlso Not String.Equals(_selectedGroup.ShortName, value) Then
                    _selectedGroup.ShortName = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public Property GroupSortId As Integer
            Get
                ' Returns 0 when no group is selected.
                Return If(_selectedGroup?.SortId, 0)
            End Get
            Set(value As Integer)
                If _selectedGroup IsNot Nothing AndAlso _selectedGroup.SortId <> value Then
                    _selectedGroup.SortId = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property IsGroupSelected As Boolean
            Get
                Return _selectedGroup IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling setter's name, for example "GroupName", so the
        ''' notification raised last names the property that was edited.
        ''' </summary>
        Private Sub OnGroupChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            _repository.MarkAsChanged(_selectedGroup)
            HasChanges = True
            OnSaveChanges()
            OnPropertyChanged(propertyName)
        End Sub

        Private Sub SetCategories()
            If _allCategories IsNot Nothing Then
                ' The HashSet gives constant-time lookups while the wrappers are built; with no
                ' selected group an empty array is used, so every wrapper starts unticked.
                Dim selectedCategories = New HashSet(Of Guid)(If(_selectedGroup?.Categories, New Guid() {}))
                ' ToList materialises the query so that the wrappers given handlers in the
                ' Categories setter are the same instances the view binds to, rather than new ones
                ' from a re-enumeration.
                Categories =
                    _allCategories _
                        .OrderBy(Function(cat) cat.SortId) _
                        .ThenBy(Function(cat) cat.Name) _
                        .Select(Function(cat) New Selectable(Of Category) With {
                            .IsSelected = selectedCategories.Contains(cat.CategoryUID),
                            .SelectableObject = cat}) _
                        .ToList()
            End If
        End Sub
#End Region

#Region "Methods"
        Public Sub CreateNewGroup()
            ' Picks one more than the highest existing SortId, so SortIds 1, 4 and 2 give 5; an
            ' empty list gives 1.
            Dim sortId As Integer = If(_groups IsNot Nothing AndAlso _groups.Count > 0, _groups.Max(Function(x) x.SortId) + 1, 1)
            Dim group As New Group() With {
                .Categories = New List(Of Guid)(),
                .Color = -1,
                .GroupUID = Guid.NewGuid(),
                .Name = "Neue Gruppe",
                .OnlyForDefinedCategories = False,
                .SortId = sortId,
                .Type = _type
            }
            ' The group is added to both the repository and the visible collection before it is
            ' selected, so it is already in the list when the bindings switch to it; its name is
            ' always the fixed default "Neue Gruppe".
            _repository.Add(group)
            _groups.Add(group)
            HasChanges = True
            OnSaveChanges()
            SelectedGroup = group
        End Sub

        Public Sub DeleteSelectedGroup()
            If _selectedGroup IsNot Nothing Then
                ' Groups held in _newGroups are only dropped from that set, while any other group
                ' is flagged IsDeleted and marked changed, so the flag reaches the repository's
                ' change tracking.
                If _newGroups.Contains(_selectedGroup) Then
                    _newGroups.Remove(_selectedGroup)
                Else
                    _selectedGroup.IsDeleted = True
                    _repository.MarkAsChanged(_selectedGroup)
                End If
                _groups.Remove(_selectedGroup)
                HasChanges = True
                OnSaveChanges()
                ' Selection moves to the first remaining group, or to Nothing once the list is
                ' empty, and this also rebuilds the category wrappers.
                SelectedGroup = _groups.FirstOrDefault()
            End If
        End Sub

        ''' <summary>
        ''' Maps the group type to the category type whose categories can be assigned, mostly one to
        ''' one, but with some renamed pairs such as DatenGrundlagenTemplates to Templates.
        ''' </summary>
        Private Function GetCategoriesType() As KategorieTypen?
            Select Case _type
                Case GruppeTypen.FoodAdnLeistungsarten
                    Return KategorieTypen.FoodLeistungsarten
                Case GruppeTypen.Klienten
                    Return KategorieTypen.Klienten
                Case GruppeTypen.Absenzart
                    Return KategorieTypen.AbsenzArt
                Case GruppeTypen.Stellenbeschreibung
                    Return KategorieTypen.Stellenbeschreibung
                Case GruppeTypen.Bewerbungsart
                    Return KategorieTypen.Bewerbungsart
                Case GruppeTypen.FoodWochenplanung
                    Return KategorieTypen.FoodWochenplanung
                Case GruppeTypen.GeforderteBewerbungsunterlagen
                    Return KategorieTypen.GeforderteBewerbungsunterlagen
                Case GruppeTypen.FoodKostenträger
                    Return KategorieTypen.FoodKostenträger
                Case GruppeTypen.Beschwerden
                    Return KategorieTypen.Beschwerden
                Case GruppeTypen.BewerberKapazitäten
                    Return KategorieTypen.BewerberKapazitäten
                Case GruppeTypen.BewerberFührerausweisen
                    Return KategorieTypen.BewerberFührerausweisen
                Case GruppeTypen.InfoCenterKategorien
                    Return KategorieTypen.InfoCenterKategorien
                Case GruppeTypen.PendenzenTypen
                    Return KategorieTypen.PendenzenTypen
                Case GruppeTypen.PendenzenGruppen
                    Return KategorieTypen.PendenzenGruppen
                Case GruppeTypen.Währungen
                    Return KategorieTypen.Währungen
                Case GruppeTypen.Bankstammdaten
                    Return KategorieTypen.Bankstammdaten
                Case GruppeTypen.BankAuszahlungsarten
                    Return KategorieTypen.BankAuszahlungsarten
                Case GruppeTypen.Kostenstellen
                    Return KategorieTypen.Kostenstellen
                Case GruppeTypen.NationalitätC
                    Return KategorieTypen.NationalitätC
                Case GruppeTypen.DatenGrundlagenTemplates
                    Return KategorieTypen.Templates
                Case GruppeTypen.FoodEssensposition
                    Return KategorieTypen.FoodEssensposition
                Case GruppeTypen.Aufenthaltsart
                    Return KategorieTypen.Aufenthaltsart
                Case GruppeTypen.DokumentenmanagementBereiche
                    Return KategorieTypen.Dokumentenbereiche
                Case GruppeTypen.DokumentenmanagementArten
                    Return KategorieTypen.Dokumentenarten
                Case GruppeTypen.ÜbersetzungsassistentFremdwörter
                    Return KategorieTypen.Fremdwörter
                Case GruppeTypen.Arbeitsplätze
                    Return KategorieTypen.Arbeitsplatz
                Case GruppeTypen.Arbeitsbereiche
                    Return KategorieTypen.Arbeitsbereich
                Case GruppeTypen.AllgemeineStrukturen
                    Return KategorieTypen.AllgemeineStrukturen
                Case GruppeTypen.Abteilungen
                    Return KategorieTypen.Abteilungen
                Case GruppeTypen.Sektoren
                    Return KategorieTypen.Sektoren
                Case GruppeTypen.DOSSEXPORT_KategorienKundenart
                    Return KategorieTypen.Kundenart
                Case GruppeTypen.EigeneFirmen
                    Return KategorieTypen.Eigenfirmen
                Case GruppeTypen.Deckungsarten
                    Return KategorieTypen.Deckungsart
                Case GruppeTypen.Korrespondenzarten
                    Return KategorieTypen.Korrespondenzart
                Case GruppeTypen.BenutzerAktionen
                    Return KategorieTypen.BenutzerAktionen
                Case GruppeTypen.GültigkeitsTypen
                    Return KategorieTypen.GültigkeitsTypen
                Case GruppeTypen.ÖsterreicherischeBundesländer
                    Return KategorieTypen.ÖsterreicherischeBundesländer
                Case GruppeTypen.Telefonnummerarten
                    Return KategorieTypen.Telefonnummerarten
                Case GruppeTypen.E_MailAdressenarten
                    Return KategorieTypen.E_MailAdressenarten
                Case GruppeTypen.SteuerArten
                    Return KategorieTypen.SteuerArten
                Case GruppeTypen.SVArten
                    Return KategorieTypen.SVArten
                Case GruppeTypen.Konfessionen
                    Return KategorieTypen.Konfessionen
                Case GruppeTypen.BeitragsgruppeAHV
                    Return KategorieTypen.BeitragsgruppeAHV
                Case GruppeTypen.Personalnummernkreise
                    Return KategorieTypen.Personalnummernkreise
            End Select
            ' Any group type not listed above falls back to the Abteilungen categories.
            Return KategorieTypen.Abteilungen
        End Function
#End Region

#Region "Custom Tasks"
        Public Async Function LoadDataAsync(Optional type As GruppeTypen? = Nothing) As Task
            Try
                IsBusy = True
                ' Passing Nothing keeps the current type, while passing a value switches this view
                ' model to that type for all later loads and new groups.
                _type = If(type, _type)
                Dim categoriesType As KategorieTypen? = GetCategoriesType()
                ' Categories are fetched on a worker task, while the groups below are read
                ' synchronously on the calling thread.
                _allCategories = If(categoriesType.HasValue,
                                    Await Task.Factory.StartNew(Function() _categoriesRepository.GetCategories(categoriesType.Value, False)),
                                    New Category() {}).ToList()
                Groups = New ObservableCollection(Of Group)(
                    _repository.GetGroups(_type, False) _
                        .OrderBy(Function(x) x.SortId) _
                        .ThenBy(Function(x) x.Name))
                ' Selection is cleared after each load; SetCategories is then called again because
                ' the setter skips the rebuild when no group was selected before, and without this
                ' call the new cache would not reach Categories.
                SelectedGroup = Nothing
                SetCategories()
            Catch ex As Exception
                ' Only the localized message is passed on and the exception itself is dropped,
                ' while Finally still clears IsBusy.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData)
            Finally
                IsBusy = False
            End Try
        End Function

        Public Async Function SaveDataAsync() As Task
            Try
                IsBusy = True
                ' HasChanges is reset only when SaveChanges finishes without throwing, so after a
                ' failed save it stays True.
                Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
                HasChanges = False
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData)
            Finally
                IsBusy = False
            End Try
        End Function
#End Region
    End Class
End Namespace
