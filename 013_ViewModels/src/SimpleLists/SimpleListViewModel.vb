' Backs a view of the simple lists linked to a task or project. It loads the lists for a link,
' shows the items of the selected list, lets the view add lists and items, edit or delete the
' selected item, and saves through the data components. Loading runs in a fixed order: linked
' object title, then the lists (which also picks the selected list), then that list's items. Edits
' to the selected item go through the SelectedItem* properties, and state edits are also logged
' for ChangedItems. Reloads run off the calling thread, and a version counter drops results that a
' newer reload has overtaken.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports Models
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.Repositories
Imports Models.SimpleList
Imports Models.TaskManagement
Imports ViewModels.Services
Imports ViewModels.SimpleLists.Queries
Imports HumanResourcesEnums

#End Region ' Imports

Namespace SimpleLists

    Public Class SimpleListViewModel
        Inherits AutoSaveViewModelBase


#Region "Fields"

        ''' <summary>
        ''' Optional; when no services are passed this stays Nothing, and every Catch block in the
        ''' class then discards the exception without reporting it.
        ''' </summary>
        Private _exceptionHandler As IExceptionHandler

        Private _localizationService As IViewModelStringsService
        ''' <summary>
        ''' Guid.Empty when no environment provider is available, which makes AddItem skip creating
        ''' an item.
        ''' </summary>
        Private _userEmploymentUID As Guid

        Private _dataComponents As ISimpleListDataComponentSystem

        ''' <summary>
        ''' When True, a pending change is saved before another link is loaded by LoadSimpleLists or
        ''' LoadSimpleListsAsync.
        ''' </summary>
        Private _saveOnChange As Boolean = True

        ''' <summary>
        ''' Passed into SimpleListItemsQuery, so it decides which items LoadListItems asks the
        ''' repository for.
        ''' </summary>
        Private _showCompleted As Boolean = True

        Private _linkedObjectTitel As String = String.Empty

        Private _linkTyp As SimpleListLinkTypen
        Private _linkUID As Guid

        Private _linkLoaded As Boolean

        ''' <summary>
        ''' Read directly by the class; the public SimpleLists property hands out a copy instead.
        ''' </summary>
        Private _simpleLists As New ObservableCollection(Of NameValuePair(Of Guid))
        ''' <summary>
        ''' Set as a side effect of the private LoadSimpleLists function (first list or Guid.Empty),
        ''' and LoadListItems reads it, so lists must be loaded before items.
        ''' </summary>
        Private _selectedSimpleList As Guid

        Public Event SimpleListItemCountChanged(sender As Object, count As Integer)

        Private _listItems As New ObservableCollection(Of SimpleListItem)
        Private _selectedItem As SimpleListItem

        ''' <summary>
        ''' Keyed by item, holding the state the item had when first changed and its latest state.
        ''' It is cleared only after a link has been loaded.
        ''' </summary>
        Private _changedItems As New Dictionary(Of SimpleListItem, (oldState As SimpleListItemStatus, newState As SimpleListItemStatus))

        ''' <summary>
        ''' Incremented by each TryReloadListItems call, so a reload can tell whether a newer one
        ''' started while it was waiting.
        ''' </summary>
        Private _reloadVersion As Integer


#End Region ' Fields

#Region "Ctor"

        ''' <summary>
        ''' The repository is mandatory and checked here; every service is optional and read through
        ''' null-conditional calls.
        ''' </summary>
        Public Sub New(repository As ISimpleListDataComponentSystem, Optional services As IServicesFactory = Nothing)

            'Repository?
            If repository Is Nothing Then
                Throw New ArgumentNullException(NameOf(repository))
            End If
            _dataComponents = repository

            'Service: Authentication
            _userEmploymentUID = If(services?.GetEnvironmentProvider?.GetUserEmploymentId, Guid.Empty)

            'Service: Localization
            _localizationService = services?.GetLocalizationService

            'Service: Exceptions
            _exceptionHandler = services?.GetExceptionHandler

        End Sub

#End Region ' Ctor

#Region "Properties"


        Public Property SaveOnChange As Boolean
            Get
                Return _saveOnChange
            End Get
            Set(value As Boolean)
                If Not _saveOnChange = value Then
                    _saveOnChange = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Property ShowCompleted As Boolean
            Get
                Return _showCompleted
            End Get
            Set(value As Boolean)
                If Not _showCompleted = value Then
                    _showCompleted = value
                    OnPropertyChanged()

                    ' The filter changed, so the visible items are fetched again with the new
                    ' flag.
                    TryReloadListItems()
                End If
            End Set
        End Property

        Public ReadOnly Property LinkedObjectTitel As String
            Get
                Return _linkedObjectTitel
            End Get
        End Property

        Public ReadOnly Property LinkTyp As SimpleListLinkTypen
            Get
                Return _linkTyp
            End Get
        End Property

        Public Property LinkLoaded As Boolean
            Get
                Return _linkLoaded
            End Get
            Private Set(value As Boolean)
                If Not Equals(_selectedItem, value) Then
                    _linkLoaded = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property SimpleLists As ObservableCollection(Of NameValuePair(Of Guid))
            Get
                ' Returns a new collection on each read, so changes a caller makes to it never
                ' reach _simpleLists; the class signals updates by raising PropertyChanged for
                ' this name instead.
                Return New ObservableCollection(Of NameValuePair(Of Guid))(_simpleLists)
            End Get
        End Property

        Public Property SelectedSimpleList As Guid
            Get
                Return _selectedSimpleList
            End Get
            Set(value As Guid)
                If Not _selectedSimpleList = value Then
                    ' The field is updated before the reload starts, because LoadListItems reads
                    ' it to build its query.
                    _selectedSimpleList = value

                    'Items laden
                    TryReloadListItems()

                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property IsSimpleListAvailable As Boolean
            Get
                Return _simpleLists.Count > 0
            End Get
        End Property


        Public Property ListItems As ObservableCollection(Of SimpleListItem)
            Get
                Return _listItems
            End Get
            Set(value As ObservableCollection(Of SimpleListItem))
                If Not Equals(_listItems, value) Then
                    _listItems = value

                    ' An empty collection leaves the previous SelectedItem in place; callers that
                    ' need it cleared set it to Nothing themselves, as AddList and the load
                    ' methods do.
                    If _listItems.Count > 0 Then
                        SelectedItem = _listItems.FirstOrDefault
                        OnPropertyChanged(NameOf(SelectedItem))
                    End If

                    OnPropertyChanged()

                    ' Listeners get the new count even when it is zero.
                    RaiseEvent SimpleListItemCountChanged(Me, _listItems.Count)
                End If
            End Set
        End Property

        Public Property SelectedItem As SimpleListItem
            Get
                Return _selectedItem
            End Get
            Set(value As SimpleListItem)
                If Not Equals(_selectedItem, value) Then
                    _selectedItem = value
                    OnPropertyChanged()

                    ' The derived SelectedItem* properties all read _selectedItem, so each is
                    ' re-announced whenever the selection changes.
                    OnPropertyChanged(NameOf(IsItemSelected))
                    OnPropertyChanged(NameOf(SelectedItemTitel))
                    OnPropertyChanged(NameOf(SelectedItemState))
                    OnPropertyChanged(NameOf(SelectedItemNote))
                    OnPropertyChanged(NameOf(SelectedItemSort))
                End If
            End Set
        End Property

        Public ReadOnly Property IsItemSelected As Boolean
            Get
                Return _selectedItem IsNot Nothing
            End Get
        End Property


        ''' <summary>
        ''' Must be called before item.State is assigned, because the current state is taken as the
        ''' old one on the first change. Example: Offen to a second state to Offen leaves an entry
        ''' whose old and new states are both Offen.
        ''' </summary>
        Private Sub ItemStateChanged(item As SimpleListItem, newState As SimpleListItemStatus)
            If item IsNot Nothing AndAlso Not item.State = newState Then
                Dim change As (oldState As SimpleListItemStatus, newState As SimpleListItemStatus) = Nothing
                ' A repeated change keeps the first recorded old state and only replaces the new
                ' one.
                If _changedItems.TryGetValue(item, change) Then
                    change.newState = newState
                    _changedItems(item) = change
                Else
                    _changedItems.Add(item, (oldState:=item.State, newState:=newState))
                End If
            End If
        End Sub

        Public ReadOnly Property ChangedItems As IReadOnlyDictionary(Of SimpleListItem, (oldState As SimpleListItemStatus, newState As SimpleListItemStatus))
            Get
                ' Entries whose state went back to the original are filtered out, so the Offen
                ' round trip above is not reported. The result is a fresh dictionary built on each
                ' read.
                Return _changedItems.Where(Function(s) Not s.Value.newState = s.Value.oldState).ToDictionary(Function(s) s.Key, Function(s) s.Value)
            End Get
        End Property

        Public Property SelectedItemState As SimpleListItemStatus
            Get
                ' With no selection the getter reports Offen, the state new items start with.
                Return If(IsItemSelected, _selectedItem.State, SimpleListItemStatus.Offen)
            End Get
            Set(value As SimpleListItemStatus)
                If IsItemSelected AndAlso Not _selectedItem.State = value Then
                    ' Logged first, while the item still holds its previous state.
                    ItemStateChanged(_selectedItem, value)
                    _selectedItem.State = value
                    OnItemChanged()
                End If
            End Set
        End Property

        Public Property SelectedItemTitel As String
            Get
                ' Without a selection the localized "not selected" text is shown, or Nothing if
                ' there is no localization service.
                Return If(IsItemSelected, _selectedItem.Name, _localizationService?.NotSelected)
            End Get
            Set(value As String)
                If IsItemSelected AndAlso Not Equals(_selectedItem.Name, value) Then
                    _selectedItem.Name = value
                    OnItemChanged()
                End If
            End Set
        End Property

        Public Property SelectedItemNote As String
            Get
                Return If(IsItemSelected, _selectedItem.Note, String.Empty)
            End Get
            Set(value As String)
                If IsItemSelected AndAlso Not Equals(_selectedItem.Note, value) Then
                    _selectedItem.Note = value
                    OnItemChanged()
                End If
            End Set
        End Property

        Public Property SelectedItemSort As Integer
            Get
                Return If(IsItemSelected, _selectedItem.Sort, 0)
            End Get
            Set(value As Integer)
                If IsItemSelected AndAlso Not _selectedItem.Sort = value Then
                    _selectedItem.Sort = value
                    OnItemChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the name of the calling setter, for example SelectedItemNote,
        ''' so exactly that property is re-announced. The item is flagged in the repository,
        ''' HasChanges is set and OnSaveChanges is called.
        ''' </summary>
        Private Sub OnItemChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            If IsItemSelected Then
                _dataComponents.SimpleListItems.MarkAsChanged(SelectedItem)
                OnPropertyChanged(propertyName)
                HasChanges = True
                OnSaveChanges()
            End If
        End Sub

#End Region ' Properties

#Region "Methods"

        Public Sub LoadSimpleLists(linkTyp As SimpleListLinkTypen, linkUID As Guid)
            Try

                IsBusy = True

                _linkTyp = linkTyp
                _linkUID = linkUID

                ' The selection is cleared before anything is saved or loaded, so edit properties
                ' cannot reach an item of the old link during the switch.
                SelectedItem = Nothing

                'Alte Daten prüfen und speichern
                If HasChanges AndAlso _saveOnChange Then
                    ' With auto-save the base class's OnSaveChanges handles the pending edits;
                    ' otherwise Save writes them synchronously.
                    If UseAutoSave Then
                        OnSaveChanges()
                    Else
                        Save()
                    End If
                End If

                _linkedObjectTitel = LoadLinkedObjectTitel()

                ' Must come before LoadListItems because it sets _selectedSimpleList.
                _simpleLists = LoadSimpleLists()
                ' Fields are assigned directly, bypassing the property setters, so the
                ' notifications below announce all changes together.
                _listItems = LoadListItems()

                OnPropertyChanged(NameOf(LinkedObjectTitel))

                OnPropertyChanged(NameOf(LinkTyp))
                OnPropertyChanged(NameOf(SimpleLists))
                OnPropertyChanged(NameOf(SelectedSimpleList))
                OnPropertyChanged(NameOf(IsSimpleListAvailable))

                OnPropertyChanged(NameOf(ListItems))

                If _listItems.Count > 0 Then
                    SelectedItem = _listItems.First
                End If

                LinkLoaded = True

                RaiseEvent SimpleListItemCountChanged(Me, _listItems.Count)

                ' The change log starts empty for the newly loaded link.
                _changedItems.Clear()
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSimpleLists, ex, NameOf(LoadSimpleLists))
            Finally
                IsBusy = False
            End Try
        End Sub


        ''' <summary>
        ''' Looks up the task or project by _linkUID; any other link type, a missing object or an
        ''' empty name all lead to the localized "not selected" text.
        ''' </summary>
        Private Function LoadLinkedObjectTitel() As String
            Dim objName As String = String.Empty

            Select Case _linkTyp
                Case SimpleListLinkTypen.Aufgabe
                    objName = _dataComponents.Tasks.GetTask(_linkUID)?.Name

                Case SimpleListLinkTypen.Projekt
                    objName = _dataComponents.CustomerProjects.GetProject(_linkUID)?.Name

                Case Else
                    objName = String.Empty

            End Select

            If Not String.IsNullOrEmpty(objName) Then
                Return objName
            Else
                Return _localizationService?.NotSelected
            End If
        End Function

        Private Function LoadSimpleLists() As ObservableCollection(Of NameValuePair(Of Guid))
            Dim lists As IEnumerable(Of SimpleList) = _dataComponents.SimpleLists.GetSimpleLists(New LinkedSimpleListQuery(_linkTyp, _linkUID))
            ' Each list becomes a name/value pair of its name and ListUID, kept in repository
            ' order.
            Dim data As List(Of NameValuePair(Of Guid)) = lists.Select(Function(x) New NameValuePair(Of Guid) With {.Name = x.Name, .Value = x.ListUID}).ToList
            If data.Count > 0 Then
                ' The first list becomes the selected one; with no lists Guid.Empty marks "no
                ' list", which LoadListItems treats as nothing to load.
                _selectedSimpleList = data.FirstOrDefault.Value
            Else
                _selectedSimpleList = Guid.Empty
            End If
            Return New ObservableCollection(Of NameValuePair(Of Guid))(data)
        End Function

        Private Function GetNewList(current As List(Of NameValuePair(Of Guid))) As SimpleList
            Dim neu As New SimpleList
            neu.LinkTyp = _linkTyp
            neu.LinkUID = _linkUID
            neu.ListUID = Guid.NewGuid
            ' The suffix is the number of lists that already exist; with two lists it is the
            ' localized text followed by " 2", and the first list gets " 0".
            neu.Name = $"{_localizationService?.NewSimpleList} {current.Count}"
            neu.Sort = 0
            neu.State = SimpleListStatus.Aktiv

            Return neu
        End Function

        Private Function LoadListItems() As ObservableCollection(Of SimpleListItem)
            ' With no selected list no query is sent and an empty collection is returned.
            If Not _selectedSimpleList = Guid.Empty Then
                Dim lists As IEnumerable(Of SimpleListItem) = _dataComponents.SimpleListItems.GetItems(New SimpleListItemsQuery(_selectedSimpleList, _showCompleted))
                ' Items are shown in ascending Sort order, whatever order the repository returns
                ' them in.
                Dim data As List(Of SimpleListItem) = lists.OrderBy(Function(s) s.Sort).ToList
                Return New ObservableCollection(Of SimpleListItem)(data)
            Else
                Return New ObservableCollection(Of SimpleListItem)
            End If
        End Function

        Public Sub AddList()
            Dim neu As SimpleList = GetNewList(_simpleLists.ToList)
            ' Registered in the repository first and mirrored into _simpleLists, so the list is
            ' visible before any save.
            _dataComponents.SimpleLists.Add(neu)
            _simpleLists.Add(New NameValuePair(Of Guid)(neu.Name, neu.ListUID))
            ' Only the field is set; the new list starts with no entries.
            _selectedSimpleList = neu.ListUID
            SelectedItem = Nothing
            ListItems = New ObservableCollection(Of SimpleListItem)
            OnPropertyChanged(NameOf(SimpleLists))
            OnPropertyChanged(NameOf(IsSimpleListAvailable))
            OnPropertyChanged(NameOf(SelectedSimpleList))

            HasChanges = True

            OnSaveChanges()

            ' Always reports zero, since the new list has no items yet.
            RaiseEvent SimpleListItemCountChanged(Me, _listItems.Count)
        End Sub

        Public Sub Save()
            Try
                IsBusy = True
                _dataComponents.SaveChanges()
                ' Only reached after SaveChanges succeeds, so a failed save leaves HasChanges
                ' True.
                HasChanges = False
            Catch exc As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSavingSimpleList, exc, NameOf(Save))
            Finally
                IsBusy = False
            End Try
        End Sub

        Public Sub AddItem()
            'Einen Eintrag anlegen, wenn keine Liste existiert, damit ein Items eingetragen werden kann
            If _simpleLists.Count = 0 Then
                AddList()
            End If

            'Neues Item erfassen
            If Not _userEmploymentUID = Guid.Empty AndAlso Not _selectedSimpleList = Guid.Empty Then
                Dim neu As SimpleListItem = New SimpleListItem With {
                    .CreatedAt = Now(),
                    .CreatorUID = _userEmploymentUID,
                    .ItemUID = Guid.NewGuid,
                    .LinkTyp = SimpleListItemLinkTypen.ExplizitKeinLink,
                    .Name = _localizationService?.NewSimpleListItem,
                    .SimpleListUID = _selectedSimpleList,
                    .Sort = If(_listItems.Count = 0, 1, _listItems.Max(Function(s) s.Sort) + 1),
                    .State = SimpleListItemStatus.Offen,
                    .Visibility = Sichtbarkeitslevel.Privat
                }

                _dataComponents.SimpleListItems.Add(neu)

                _listItems.Add(neu)
                ' Selecting the new item lets the view edit its title at once.
                SelectedItem = neu
            End If

            Dim currentList As Guid = _selectedSimpleList
            OnPropertyChanged(NameOf(SimpleLists))
            OnPropertyChanged(NameOf(IsSimpleListAvailable))
            SelectedSimpleList = currentList
            OnPropertyChanged(NameOf(ListItems))
            RaiseEvent SimpleListItemCountChanged(Me, _listItems.Count)

            HasChanges = True

            OnSaveChanges()
        End Sub

        Public Sub DeleteItem()
            If IsItemSelected Then
                ' Removed from the repository first, then from the visible collection, while
                ' _selectedItem still refers to it.
                _dataComponents.SimpleListItems.Delete(_selectedItem)
                _listItems.Remove(_selectedItem)
                ' With entries left, the first remaining entry becomes selected.
                If _listItems.Count = 0 Then
                    SelectedItem = Nothing
                Else
                    SelectedItem = _listItems.First
                End If
                HasChanges = True

                OnSaveChanges()

                RaiseEvent SimpleListItemCountChanged(Me, _listItems.Count)
            End If
        End Sub

#End Region ' Methods

#Region "Async"

        Public Async Function LoadSimpleListsAsync(linkTyp As SimpleListLinkTypen, linkUID As Guid) As Task
            Try

                IsBusy = True

                _linkTyp = linkTyp
                _linkUID = linkUID

                SelectedItem = Nothing

                'Alte Daten prüfen und speichern
                If HasChanges AndAlso _saveOnChange Then
                    If UseAutoSave Then
                        OnSaveChanges()
                    Else
                        Await SaveAsync()
                    End If
                End If

                ' Each step runs on a worker task but is awaited before the next, keeping the
                ' title, lists, items order that the shared fields need.
                _linkedObjectTitel = Await Task.Factory.StartNew(AddressOf LoadLinkedObjectTitel)
                _simpleLists = Await Task.Factory.StartNew(AddressOf LoadSimpleLists)
                _listItems = Await Task.Factory.StartNew(AddressOf LoadListItems)

                ' These notifications run after the awaits, on the context the method resumed on.
                OnPropertyChanged(NameOf(LinkedObjectTitel))
                OnPropertyChanged(NameOf(LinkTyp))
                OnPropertyChanged(NameOf(SimpleLists))
                OnPropertyChanged(NameOf(IsSimpleListAvailable))
                OnPropertyChanged(NameOf(SelectedSimpleList))
                OnPropertyChanged(NameOf(ListItems))

                If _listItems.Count > 0 Then
                    SelectedItem = _listItems.First
                End If

                LinkLoaded = True

                RaiseEvent SimpleListItemCountChanged(Me, _listItems.Count)

                _changedItems.Clear()
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSimpleLists, ex, NameOf(LoadSimpleListsAsync))
            Finally
                IsBusy = False
            End Try
        End Function

        ''' <summary>
        ''' Async Sub, so callers cannot await it; errors are caught here and passed to the
        ''' exception handler, if there is one.
        ''' </summary>
        Public Async Sub TryReloadListItems()
            Try
                IsBusy = True

                _reloadVersion += 1
                ' Each call captures its own number. If two reloads overlap, only the one started
                ' last assigns ListItems, and the earlier one's result is dropped.
                Dim version As Integer = _reloadVersion

                ' LoadListItems reads _selectedSimpleList and _showCompleted when the task runs,
                ' not when this call started.
                Dim list As ObservableCollection(Of SimpleListItem) = Await Task.Factory.StartNew(AddressOf LoadListItems)
                If version = _reloadVersion Then
                    ListItems = list
                End If

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSimpleListItems, ex, NameOf(TryReloadListItems))
            Finally
                IsBusy = False
            End Try
        End Sub

        Public Async Function SaveAsync() As Task
            Try
                IsBusy = True
                ' SaveChanges runs on a worker task; HasChanges is reset only after it completes
                ' without an exception.
                Await Task.Factory.StartNew(AddressOf _dataComponents.SaveChanges)
                HasChanges = False
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSavingSimpleList, ex, NameOf(SaveAsync))
            Finally
                IsBusy = False
            End Try
        End Function

#End Region

    End Class

End Namespace
