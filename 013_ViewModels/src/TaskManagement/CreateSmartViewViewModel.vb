' Backs a dialog that creates or edits a saved task filter, called a smart view. It loads choice
' lists from the repository, preselects them from an existing SmartView when one is given, and
' writes the user's choices back as a JSON-serialized view record. LoadDataAsync gathers every
' list off the calling thread through GetData and the Get* helpers, assigns them to the bound
' properties, and then SetSmartViewData copies names, flags, people, teams and time ranges from
' the edited view. SaveAsync goes the other way: GetSmartView fills a SmartView from the backing
' fields, UpdateView stores it in a view record, and the repository commits. The Use* flags decide
' which filter lists are saved, and loading turns on only the flags whose saved filters are
' non-empty.
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.Employees
Imports Models.Extensions.Organization
Imports Models.Organization
Imports Models.Repositories
Imports Models.TaskManagement
Imports Models.TaskManagement.Extensions
Imports Newtonsoft.Json
Imports ViewModels.Employees.Command
Imports ViewModels.Organization.Commands

Namespace TaskManagement
    Partial Public Class CreateSmartViewViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Each Use* flag gates one filter. GetSmartView saves the selected UIDs of that list only
        ''' while its flag is true, and stores an empty set otherwise. SetSmartViewData turns the
        ''' flag on only when the saved set has at least one entry. So a filter that is enabled with
        ''' nothing selected comes back disabled after a save and reload.
        ''' </summary>
        Private _useContexts As Boolean
        Private _useCreators As Boolean
        Private _useEditors As Boolean
        Private _useObservers As Boolean
        Private _usePinTypes As Boolean
        Private _useProjects As Boolean
        Private _useStates As Boolean
        Private _useTypes As Boolean

        ''' <summary>
        ''' Like the other scalar properties in this class, the setter raises PropertyChanged only
        ''' when the value actually changes, so assigning the same value again stays silent.
        ''' </summary>
        Public Property UseContexts() As Boolean
            Get
                Return _useContexts
            End Get
            Set(value As Boolean)
                If Not _useContexts = value Then
                    _useContexts = value
                    OnPropertyChanged("UseContexts")
                End If
            End Set
        End Property

        Public Property UseCreators() As Boolean
            Get
                Return _useCreators
            End Get
            Set(value As Boolean)
                If Not _useCreators = value Then
                    _useCreators = value
                    OnPropertyChanged("UseCreators")
                End If
            End Set
        End Property

        Public Property UseEditors() As Boolean
            Get
                Return _useEditors
            End Get
            Set(value As Boolean)
                If Not _useEditors = value Then
                    _useEditors = value
                    OnPropertyChanged("UseEditors")
                End If
            End Set
        End Property

        Public Property UseObservers() As Boolean
            Get
                Return _useObservers
            End Get
            Set(value As Boolean)
                If Not _useObservers = value Then
                    _useObservers = value
                    OnPropertyChanged("UseObservers")
                End If
            End Set
        End Property

        Public Property UsePinTypes() As Boolean
            Get
                Return _usePinTypes
            End Get
            Set(value As Boolean)
                If Not _usePinTypes = value Then
                    _usePinTypes = value
                    OnPropertyChanged("UsePinTypes")
                End If
            End Set
        End Property

        Public Property UseProjects() As Boolean
            Get
                Return _useProjects
            End Get
            Set(value As Boolean)
                If Not _useProjects = value Then
                    _useProjects = value
                    OnPropertyChanged("UseProjects")
                End If
            End Set
        End Property

        Public Property UseStates() As Boolean
            Get
                Return _useStates
            End Get
            Set(value As Boolean)
                If Not _useStates = value Then
                    _useStates = value
                    OnPropertyChanged("UseStates")
                End If
            End Set
        End Property

        Public Property UseTypes() As Boolean
            Get
                Return _useTypes
            End Get
            Set(value As Boolean)
                If Not _useTypes = value Then
                    _useTypes = value
                    OnPropertyChanged("UseTypes")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Saved unchanged into SmartView.TaskGrouping by GetSmartView and restored by
        ''' SetSmartViewData. The choices offered for it come from TaskGroupings.
        ''' </summary>
        Private _taskGrouping As TaskGroupings

        Public Property TaskGrouping() As TaskGroupings
            Get
                Return _taskGrouping
            End Get
            Set(value As TaskGroupings)
                If Not _taskGrouping = value Then
                    _taskGrouping = value
                    OnPropertyChanged("TaskGrouping")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Saved unchanged into SmartView.TaskSelection and restored by SetSmartViewData. The
        ''' choices offered for it come from TaskSelections.
        ''' </summary>
        Private _taskSelection As TaskSelectionListContents

        Public Property TaskSelection() As TaskSelectionListContents
            Get
                Return _taskSelection
            End Get
            Set(value As TaskSelectionListContents)
                If Not _taskSelection = value Then
                    _taskSelection = value
                    OnPropertyChanged("TaskSelection")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The filter lists are replaced wholesale by LoadDataAsync through the private setters.
        ''' List(Of T) does not override Equals, so every new list raises PropertyChanged, while
        ''' changes inside a list, such as IsSelected, raise nothing here. GetSmartView reads the
        ''' selection back from each entry's IsSelected.
        ''' </summary>
        Private _contexts As List(Of Models.TaskManagement.FilterData) = New List(Of Models.TaskManagement.FilterData)

        Public Property Contexts() As List(Of Models.TaskManagement.FilterData)
            Get
                Return _contexts
            End Get
            Private Set(value As List(Of Models.TaskManagement.FilterData))
                If Not Equals(_contexts, value) Then
                    _contexts = value
                    OnPropertyChanged("Contexts")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the neighbouring lists, this one starts as Nothing and holds data only after
        ''' LoadDataAsync has run.
        ''' </summary>
        Private _pinTypes As List(Of Models.TaskManagement.FilterData)

        Public Property PinTypes() As List(Of Models.TaskManagement.FilterData)
            Get
                Return _pinTypes
            End Get
            Private Set(value As List(Of Models.TaskManagement.FilterData))
                If Not Equals(_pinTypes, value) Then
                    _pinTypes = value
                    OnPropertyChanged("PinTypes")
                End If
            End Set
        End Property

        Private _projects As List(Of Models.TaskManagement.FilterData) = New List(Of Models.TaskManagement.FilterData)

        Public Property Projects() As List(Of Models.TaskManagement.FilterData)
            Get
                Return _projects
            End Get
            Private Set(value As List(Of Models.TaskManagement.FilterData))
                If Not Equals(_projects, value) Then
                    _projects = value
                    OnPropertyChanged("Projects")
                End If
            End Set
        End Property

        Private _types As List(Of Models.TaskManagement.FilterData) = New List(Of Models.TaskManagement.FilterData)

        Public Property Types() As List(Of Models.TaskManagement.FilterData)
            Get
                Return _types
            End Get
            Private Set(value As List(Of Models.TaskManagement.FilterData))
                If Not Equals(_types, value) Then
                    _types = value
                    OnPropertyChanged("Types")
                End If
            End Set
        End Property

        Private _states As List(Of Models.TaskManagement.FilterData) = New List(Of Models.TaskManagement.FilterData)

        Public Property States() As List(Of Models.TaskManagement.FilterData)
            Get
                Return _states
            End Get
            Private Set(value As List(Of Models.TaskManagement.FilterData))
                If Not Equals(_states, value) Then
                    _states = value
                    OnPropertyChanged("States")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Editors, creators and observers hold the people chosen for the matching filters. For
        ''' these lists every entry counts as chosen, because the Employment overload of GetSelected
        ''' ignores IsSelected.
        ''' </summary>
        Private _editors As ObservableCollection(Of Models.TaskManagement.Employment) = New ObservableCollection(Of Models.TaskManagement.Employment)

        Public Property Editors() As ObservableCollection(Of Models.TaskManagement.Employment)
            Get
                Return _editors
            End Get
            Private Set(value As ObservableCollection(Of Models.TaskManagement.Employment))
                If Not Equals(_editors, value) Then
                    _editors = value
                    OnPropertyChanged("Editors")
                End If
            End Set
        End Property

        Private _creators As ObservableCollection(Of Models.TaskManagement.Employment) = New ObservableCollection(Of Models.TaskManagement.Employment)

        Public Property Creators() As ObservableCollection(Of Models.TaskManagement.Employment)
            Get
                Return _creators
            End Get
            Set(value As ObservableCollection(Of Models.TaskManagement.Employment))
                If Not Equals(_creators, value) Then
                    _creators = value
                    OnPropertyChanged("Creators")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Has no initial collection. It stays Nothing until SetSmartViewData, AddObserver or
        ''' AddObserverUserEmploymentPlaceholder creates one.
        ''' </summary>
        Private _observers As ObservableCollection(Of Models.TaskManagement.Employment)

        Public Property Observers() As ObservableCollection(Of Models.TaskManagement.Employment)
            Get
                Return _observers
            End Get
            Private Set(value As ObservableCollection(Of Models.TaskManagement.Employment))
                If Not Equals(_observers, value) Then
                    _observers = value
                    OnPropertyChanged("Observers")
                End If
            End Set
        End Property

        Private _customerProjects As ObservableCollection(Of Models.CustomerManagement.CustomerProject)

        Public Property CustomerProjects() As ObservableCollection(Of Models.CustomerManagement.CustomerProject)
            Get
                Return _customerProjects
            End Get
            Private Set(value As ObservableCollection(Of Models.CustomerManagement.CustomerProject))
                If Not Equals(_customerProjects, value) Then
                    _customerProjects = value
                    OnPropertyChanged("CustomerProjects")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Filled once in the constructor and never replaced, so bindings need no change
        ''' notification for it.
        ''' </summary>
        Private ReadOnly _taskGroupings As IList(Of NameValuePair(Of TaskGroupings))

        Public ReadOnly Property TaskGroupings() As IList(Of NameValuePair(Of TaskGroupings))
            Get
                Return _taskGroupings
            End Get
        End Property

        Private ReadOnly _taskSelections As IList(Of NameValuePair(Of TaskSelectionListContents))

        Public ReadOnly Property TaskSelections() As IList(Of NameValuePair(Of TaskSelectionListContents))
            Get
                Return _taskSelections
            End Get
        End Property

        ''' <summary>
        ''' Actualities and Intervals come from the fixed lists built in GetActualities and
        ''' GetIntervals. They supply the pickers for all three time ranges.
        ''' </summary>
        Private _actualities As List(Of NameValuePair(Of TimeRangeActualities))

        Public Property Actualities() As List(Of NameValuePair(Of TimeRangeActualities))
            Get
                Return _actualities
            End Get
            Private Set(value As List(Of NameValuePair(Of TimeRangeActualities)))
                If Not Equals(_actualities, value) Then
                    _actualities = value
                    OnPropertyChanged("Actualities")
                End If
            End Set
        End Property

        Private _intervals As List(Of NameValuePair(Of TimeRangeIntervals))

        Public Property Intervals() As List(Of NameValuePair(Of TimeRangeIntervals))
            Get
                Return _intervals
            End Get
            Private Set(value As List(Of NameValuePair(Of TimeRangeIntervals)))
                If Not Equals(_intervals, value) Then
                    _intervals = value
                    OnPropertyChanged("Intervals")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The deadline, reminder and last-change ranges each have a flag, a direction, a unit and
        ''' a count. GetSmartView saves a TimeRange only while its flag is on, and SetTimeRanges
        ''' fills the three parts back from a loaded view.
        ''' </summary>
        Private _useDeadline As Boolean

        Public Property UseDeadline() As Boolean
            Get
                Return _useDeadline
            End Get
            Set(value As Boolean)
                If Not _useDeadline = value Then
                    _useDeadline = value
                    OnPropertyChanged("UseDeadline")
                End If
            End Set
        End Property

        Private _deadlineActuality As TimeRangeActualities

        Public Property DeadlineActuality() As TimeRangeActualities
            Get
                Return _deadlineActuality
            End Get
            Set(value As TimeRangeActualities)
                If Not _deadlineActuality = value Then
                    _deadlineActuality = value
                    OnPropertyChanged("DeadlineActuality")
                End If
            End Set
        End Property

        Private _deadlineInterval As TimeRangeIntervals

        Public Property DeadlineInterval() As TimeRangeIntervals
            Get
                Return _deadlineInterval
            End Get
            Set(value As TimeRangeIntervals)
                If Not _deadlineInterval = value Then
                    _deadlineInterval = value
                    OnPropertyChanged("DeadlineInterval")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The number of interval units. No range check is made here, so zero or negative values
        ''' pass unchanged into the saved TimeRange.
        ''' </summary>
        Private _deadlineIntervalValue As Integer

        Public Property DeadlineIntervalValue() As Integer
            Get
                Return _deadlineIntervalValue
            End Get
            Set(value As Integer)
                If Not _deadlineIntervalValue = value Then
                    _deadlineIntervalValue = value
                    OnPropertyChanged("DeadlineIntervalValue")
                End If
            End Set
        End Property

        Private _useReminder As Boolean

        Public Property UseReminder() As Boolean
            Get
                Return _useReminder
            End Get
            Set(value As Boolean)
                If Not _useReminder = value Then
                    _useReminder = value
                    OnPropertyChanged("UseReminder")
                End If
            End Set
        End Property

        Private _reminderActuality As TimeRangeActualities

        Public Property ReminderActuality() As TimeRangeActualities
            Get
                Return _reminderActuality
            End Get
            Set(value As TimeRangeActualities)
                If Not _reminderActuality = value Then
                    _reminderActuality = value
                    OnPropertyChanged("ReminderActuality")
                End If
            End Set
        End Property

        Private _reminderInterval As TimeRangeIntervals

        Public Property ReminderInterval() As TimeRangeIntervals
            Get
                Return _reminderInterval
            End Get
            Set(value As TimeRangeIntervals)
                If Not _reminderInterval = value Then
                    _reminderInterval = value
                    OnPropertyChanged("ReminderInterval")
                End If
            End Set
        End Property

        Private _reminderIntervalValue As Integer

        Public Property ReminderIntervalValue() As Integer
            Get
                Return _reminderIntervalValue
            End Get
            Set(value As Integer)
                If Not _reminderIntervalValue = value Then
                    _reminderIntervalValue = value
                    OnPropertyChanged("ReminderIntervalValue")
                End If
            End Set
        End Property

        Private _uselastChange As Boolean

        Public Property UseLastChange() As Boolean
            Get
                Return _uselastChange
            End Get
            Set(value As Boolean)
                If Not _uselastChange = value Then
                    _uselastChange = value
                    OnPropertyChanged("UseLastChange")
                End If
            End Set
        End Property

        Private _lastChangeActuality As TimeRangeActualities

        Public Property LastChangeActuality() As TimeRangeActualities
            Get
                Return _lastChangeActuality
            End Get
            Set(value As TimeRangeActualities)
                If Not _lastChangeActuality = value Then
                    _lastChangeActuality = value
                    OnPropertyChanged("LastChangeActuality")
                End If
            End Set
        End Property

        Private _lastChangeInterval As TimeRangeIntervals

        Public Property LastChangeInterval() As TimeRangeIntervals
            Get
                Return _lastChangeInterval
            End Get
            Set(value As TimeRangeIntervals)
                If Not _lastChangeInterval = value Then
                    _lastChangeInterval = value
                    OnPropertyChanged("LastChangeInterval")
                End If
            End Set
        End Property

        Private _lastChangeIntervalValue As Integer

        Public Property LastChangeIntervalValue() As Integer
            Get
                Return _lastChangeIntervalValue
            End Get
            Set(value As Integer)
                If Not _lastChangeIntervalValue = value Then
                    _lastChangeIntervalValue = value
                    OnPropertyChanged("LastChangeIntervalValue")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The factory choices, led by an "Alle" entry whose value is Guid.Empty; see GetFactories.
        ''' </summary>
        Private _factories As List(Of NameValuePair(Of Guid))

        Public Property Factories() As List(Of NameValuePair(Of Guid))
            Get
                Return _factories
            End Get
            Private Set(value As List(Of NameValuePair(Of Guid)))
                If Not Equals(_factories, value) Then
                    _factories = value
                    OnPropertyChanged("Factories")
                End If
            End Set
        End Property

        ''' <summary>
        ''' _departments holds every loaded department, and _factoryDepartments holds the subset for
        ''' the current factory, which is what Departments exposes. Only the FactoryUID setter
        ''' refreshes the subset. _factory starts as Guid.Empty, so Departments stays Nothing until
        ''' a different factory is assigned.
        ''' </summary>
        Private _departments As List(Of Department)
        Private _factoryDepartments As List(Of Department)

        Public Property Departments() As List(Of Department)
            Get
                Return _factoryDepartments
            End Get
            Private Set(value As List(Of Department))
                If Not Equals(_factoryDepartments, value) Then
                    _factoryDepartments = value
                    OnPropertyChanged("Departments")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Backs ViewName. GetSmartView copies it to SmartView.Name and UpdateView copies it to the
        ''' view record's Name.
        ''' </summary>
        Private _name As String

        Public Property ViewName() As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' String.Equals treats Nothing and "" as different, so changing a Nothing name to
                ' an empty string still raises the notification.
                If Not String.Equals(_name, value) Then
                    _name = value
                    OnPropertyChanged("ViewName")
                End If
            End Set
        End Property

        Private _shortName As String

        Public Property ViewShortName() As String
            Get
                Return _shortName
            End Get
            Set(value As String)
                If Not String.Equals(_shortName, value) Then
                    _shortName = value
                    OnPropertyChanged("ViewShortName")
                End If
            End Set
        End Property

        Private _sortId As Integer

        Public Property ViewSortId() As Integer
            Get
                Return _sortId
            End Get
            Set(value As Integer)
                If Not _sortId = value Then
                    _sortId = value
                    OnPropertyChanged("ViewSortId")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Held as a Color here, but stored as a 32-bit ARGB integer through ToArgb and rebuilt
        ''' with Color.FromArgb when a view is loaded.
        ''' </summary>
        Private _color As Color

        Public Property ViewColor() As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                If Not _color = value Then
                    _color = value
                    OnPropertyChanged("ViewColor")
                End If
            End Set
        End Property

        ''' <summary>
        ''' When true, the saved view record is bound to the current employment, and the factory and
        ''' department choices are stored as Guid.Empty; see UpdateView.
        ''' </summary>
        Private _onlyMe As Boolean

        Public Property OnlyMe() As Boolean
            Get
                Return _onlyMe
            End Get
            Set(value As Boolean)
                If Not _onlyMe = value Then
                    _onlyMe = value
                    OnPropertyChanged("OnlyMe")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Besides the saved factory, this choice also decides which departments are offered.
        ''' </summary>
        Private _factory As Guid

        Public Property FactoryUID() As Guid
            Get
                Return _factory
            End Get
            Set(value As Guid)
                If Not _factory = value Then
                    _factory = value
                    ' Keeps the departments that list Guid.Empty among their businesses, such as
                    ' the leading "Alle" entry, plus those of the chosen factory. For example,
                    ' with D1 {F1}, D2 {F2} and "Alle" {Empty}, choosing F1 leaves "Alle" and D1.
                    ' The filter reads _departments, so it must not run before LoadDataAsync has
                    ' assigned that list.
                    Departments = _departments.Where(Function(x) x.Businesses.Contains(Guid.Empty) OrElse x.Businesses.Contains(value)).ToList
                    OnPropertyChanged("FactoryUID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored in the view record only while OnlyMe is false; otherwise UpdateView writes
        ''' Guid.Empty.
        ''' </summary>
        Private _department As Guid

        Public Property DepartmentUID() As Guid
            Get
                Return _department
            End Get
            Set(value As Guid)
                If Not _department = value Then
                    _department = value
                    OnPropertyChanged("DepartmentUID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Employments and Teams are saved in full into SmartView.Employments and SmartView.Teams;
        ''' no Use flag gates them.
        ''' </summary>
        Private _employments As ObservableCollection(Of Models.TaskManagement.Employment) = New ObservableCollection(Of Models.TaskManagement.Employment)

        Public Property Employments() As ObservableCollection(Of Models.TaskManagement.Employment)
            Get
                Return _employments
            End Get
            Set(value As ObservableCollection(Of Models.TaskManagement.Employment))
                If Not Equals(_employments, value) Then
                    _employments = value
                    OnPropertyChanged("Employments")
                End If
            End Set
        End Property

        Private _teams As ObservableCollection(Of Models.Organization.Team) = New ObservableCollection(Of Models.Organization.Team)

        Public Property Teams() As ObservableCollection(Of Models.Organization.Team)
            Get
                Return _teams
            End Get
            Set(value As ObservableCollection(Of Models.Organization.Team))
                If Not Equals(_teams, value) Then
                    _teams = value
                    OnPropertyChanged("Teams")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Checks the two required dependencies and stores the rest. The factory and department
        ''' filters default to empty arrays, so later LINQ calls never receive Nothing. Without an
        ''' enumNames service, the null-conditional call makes every name Nothing. The optional
        ''' commands leave the matching Add* methods without effect when they are absent. This
        ''' overload leaves _createdSmartView as Nothing, so loading uses the defaults for a new
        ''' view and saving creates a new one.
        ''' </summary>
        Public Sub New(repository As ITaskUnitOfWork, contextFactory As Func(Of Entities), employmentUID As Guid, factories As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), enumNames As Services.IEnumNamesService, Optional selectEmploymentCommand As ISelectEmploymentCommand = Nothing, Optional localizationService As Services.IViewModelStringsService = Nothing, Optional selectTeamCommand As ISelectTeamCommand = Nothing)
            If repository Is Nothing Then Throw New ArgumentNullException("repository")
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
            _repository = repository
            _filterFactories = If(factories, New Guid() {})
            _filterDepartments = If(departments, New Guid() {})
            _employmentUID = employmentUID
            _selectEmploymentCommand = selectEmploymentCommand
            _localizationService = localizationService
            _selectTeamCommand = selectTeamCommand
            _taskGroupings = NameValuePair(Of TaskGroupings).CreateList(Function(x) enumNames?.GetName(x), Function(x) x.Name)
            _taskSelections = NameValuePair(Of TaskSelectionListContents).CreateList(Function(x) enumNames?.GetName(x), Function(x) x.Name)
        End Sub

        ''' <summary>
        ''' Edit mode: the given view drives preselection in the Get* helpers and in
        ''' SetSmartViewData, and SaveAsync updates that same object, so it keeps its ViewUID.
        ''' </summary>
        Public Sub New(repository As ITaskUnitOfWork, contextFactory As Func(Of Entities), smartView As SmartView, employmentUID As Guid, factories As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), enumNames As Services.IEnumNamesService, Optional selectEmploymentCommand As ISelectEmploymentCommand = Nothing, Optional localizationService As Services.IViewModelStringsService = Nothing, Optional selectTeamCommand As ISelectTeamCommand = Nothing)
            Me.New(repository, contextFactory, employmentUID, factories, departments, enumNames, selectEmploymentCommand, localizationService, selectTeamCommand)
            _createdSmartView = smartView
        End Sub

        ''' <summary>
        ''' Setting the selection also recomputes the stored CanRemoveEditor flag, and creators
        ''' follow the same pattern. Observers, employments and teams instead compute CanRemove* on
        ''' read and raise its notification from the selection setter.
        ''' </summary>
        Private _selectedEditor As Models.TaskManagement.Employment

        Public Property SelectedEditor() As Models.TaskManagement.Employment
            Get
                Return _selectedEditor
            End Get
            Set(value As Models.TaskManagement.Employment)
                If Not Equals(_selectedEditor, value) Then
                    _selectedEditor = value
                    OnPropertyChanged("SelectedEditor")
                    CanRemoveEditor = value IsNot Nothing
                End If
            End Set
        End Property

        Private _canRemoveEditor As Boolean

        Public Property CanRemoveEditor() As Boolean
            Get
                Return _canRemoveEditor
            End Get
            Private Set(value As Boolean)
                If Not _canRemoveEditor = value Then
                    _canRemoveEditor = value
                    OnPropertyChanged("CanRemoveEditor")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The selection is captured before removal. If a collection-change handler moves the
        ''' selection during Remove, that new choice stays. Otherwise the selection is cleared,
        ''' which also turns CanRemoveEditor false.
        ''' </summary>
        Public Sub RemoveEditor()
            If Not _canRemoveEditor Then Exit Sub
            Dim x As Models.TaskManagement.Employment = _selectedEditor
            _editors.Remove(_selectedEditor)
            If Equals(x, _selectedEditor) Then SelectedEditor = Nothing
        End Sub

        Private _selectedCreator As Models.TaskManagement.Employment

        Public Property SelectedCreator() As Models.TaskManagement.Employment
            Get
                Return _selectedCreator
            End Get
            Set(value As Models.TaskManagement.Employment)
                If Not Equals(_selectedCreator, value) Then
                    _selectedCreator = value
                    OnPropertyChanged("SelectedCreator")
                    CanRemoveCreator = value IsNot Nothing
                End If
            End Set
        End Property

        Private _canRemoveCreator As Boolean

        Public Property CanRemoveCreator() As Boolean
            Get
                Return _canRemoveCreator
            End Get
            Private Set(value As Boolean)
                If Not _canRemoveCreator = value Then
                    _canRemoveCreator = value
                    OnPropertyChanged("CanRemoveCreator")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Follows the same steps as RemoveEditor, for the creator list and CanRemoveCreator.
        ''' </summary>
        Public Sub RemoveCreator()
            If Not _canRemoveCreator Then Exit Sub
            Dim x As Models.TaskManagement.Employment = _selectedCreator
            _creators.Remove(_selectedCreator)
            If Equals(x, _selectedCreator) Then SelectedCreator = Nothing
        End Sub

        Private _selectedObserver As Models.TaskManagement.Employment

        Public Property SelectedObserver() As Models.TaskManagement.Employment
            Get
                Return _selectedObserver
            End Get
            Set(value As Models.TaskManagement.Employment)
                If Not Equals(_selectedObserver, value) Then
                    _selectedObserver = value
                    OnPropertyChanged("SelectedObserver")
                    OnPropertyChanged("CanRemoveObserver")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Computed on every read. SelectedObserver raises its notification, because nothing else
        ''' would.
        ''' </summary>
        Public ReadOnly Property CanRemoveObserver() As Boolean
            Get
                Return _selectedObserver IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Follows the same capture, remove and conditional-clear steps as RemoveEditor, for
        ''' observers.
        ''' </summary>
        Public Sub RemoveObserver()
            If Not CanRemoveObserver Then Exit Sub
            Dim x As Models.TaskManagement.Employment = _selectedObserver
            _observers.Remove(_selectedObserver)
            If Equals(x, _selectedObserver) Then SelectedObserver = Nothing
        End Sub

        Private _selectedEmployment As Models.TaskManagement.Employment

        Public Property SelectedEmployment() As Models.TaskManagement.Employment
            Get
                Return _selectedEmployment
            End Get
            Set(value As Models.TaskManagement.Employment)
                If Not Equals(_selectedEmployment, value) Then
                    _selectedEmployment = value
                    OnPropertyChanged("SelectedEmployment")
                    OnPropertyChanged("CanRemoveEmployment")
                End If
            End Set
        End Property

        Public ReadOnly Property CanRemoveEmployment() As Boolean
            Get
                Return _selectedEmployment IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Follows the same steps, with the comparison written the other way round; the effect is
        ''' the same.
        ''' </summary>
        Public Sub RemoveEmployment()
            If Not CanRemoveEmployment Then Exit Sub
            Dim x As Models.TaskManagement.Employment = _selectedEmployment
            _employments.Remove(_selectedEmployment)
            If Equals(_selectedEmployment, x) Then SelectedEmployment = Nothing
        End Sub

        Private _selectedTeam As Team

        Public Property SelectedTeam() As Team
            Get
                Return _selectedTeam
            End Get
            Set(value As Team)
                If Not Equals(_selectedTeam, value) Then
                    _selectedTeam = value
                    OnPropertyChanged("SelectedTeam")
                    OnPropertyChanged("CanRemoveTeam")
                End If
            End Set
        End Property

        Public ReadOnly Property CanRemoveTeam() As Boolean
            Get
                Return _selectedTeam IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Follows the same steps for the team list.
        ''' </summary>
        Public Sub RemoveTeam()
            If Not CanRemoveTeam Then Exit Sub
            Dim x As Team = _selectedTeam
            _teams.Remove(_selectedTeam)
            If Equals(_selectedTeam, x) Then SelectedTeam = Nothing
        End Sub

        ''' <summary>
        ''' Asks the selection command for employments, passing the UIDs already listed, and appends
        ''' each result converted to the task-management Employment shape with IsSelected set.
        ''' Returned entries are appended without a check against the list. Nothing happens when
        ''' there is no command, or when it returns Nothing or an empty result.
        ''' </summary>
        Public Sub AddEditors()
            If _selectEmploymentCommand IsNot Nothing Then
                Dim ids As IEnumerable(Of Guid) = _editors.Select(Function(x) x.UID)
                Dim employments = _selectEmploymentCommand.GetEmployments(ids, True, Nothing, Nothing)
                If employments IsNot Nothing AndAlso employments.Count > 0 Then
                    For Each employment As Models.Employees.Employment In employments
                        _editors.Add(New Models.TaskManagement.Employment With {
                                .Category = employment.Category,
                                .DepartmentColor = employment.DepartmentColor,
                                .DepartmentShortName = employment.DepartmentShortname,
                                .FactoryColor = employment.BusinessColor,
                                .FactoryShortName = employment.BusinessShortname,
                                .Gender = employment.Gender,
                                .Icon = employment.EmployeeFoto,
                                .IsSelected = True,
                                .Name = employment.EmployeeName,
                                .UID = employment.EmploymentUID})
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works exactly like AddEditors, but fills the creator list.
        ''' </summary>
        Public Sub AddCreators()
            If _selectEmploymentCommand IsNot Nothing Then
                Dim ids As IEnumerable(Of Guid) = _creators.Select(Function(x) x.UID)
                Dim employments = _selectEmploymentCommand.GetEmployments(ids, True, Nothing, Nothing)
                If employments IsNot Nothing AndAlso employments.Count > 0 Then
                    For Each employment As Models.Employees.Employment In employments
                        _creators.Add(New Models.TaskManagement.Employment With {
                                .Category = employment.Category,
                                .DepartmentColor = employment.DepartmentColor,
                                .DepartmentShortName = employment.DepartmentShortname,
                                .FactoryColor = employment.BusinessColor,
                                .FactoryShortName = employment.BusinessShortname,
                                .Gender = employment.Gender,
                                .Icon = employment.EmployeeFoto,
                                .IsSelected = True,
                                .Name = employment.EmployeeName,
                                .UID = employment.EmploymentUID})
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works like AddEditors for observers, but first creates the collection, because
        ''' _observers starts as Nothing.
        ''' </summary>
        Public Sub AddObserver()
            If _selectEmploymentCommand IsNot Nothing Then
                If Observers Is Nothing Then
                    Observers = New ObservableCollection(Of Models.TaskManagement.Employment)
                End If
                Dim ids As IEnumerable(Of Guid) = _observers.Select(Function(x) x.UID)
                Dim employments = _selectEmploymentCommand.GetEmployments(ids, True, Nothing, Nothing)
                If employments IsNot Nothing AndAlso employments.Count > 0 Then
                    For Each employment As Models.Employees.Employment In employments
                        _observers.Add(New Models.TaskManagement.Employment With {
                                .Category = employment.Category,
                                .DepartmentColor = employment.DepartmentColor,
                                .DepartmentShortName = employment.DepartmentShortname,
                                .FactoryColor = employment.BusinessColor,
                                .FactoryShortName = employment.BusinessShortname,
                                .Gender = employment.Gender,
                                .Icon = employment.EmployeeFoto,
                                .IsSelected = True,
                                .Name = employment.EmployeeName,
                                .UID = employment.EmploymentUID})
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds the current-user placeholder entry at most once, because a second call finds its
        ''' UID already listed and does nothing.
        ''' </summary>
        Public Sub AddEditorUserEmploymentPlaceholder()
            If Editors Is Nothing Then
                Editors = New ObservableCollection(Of Models.TaskManagement.Employment)
            End If
            If Not Editors.Select(Function(s) s.UID).Contains(Models.TaskManagement.SmartView.UserEmploymentIDPlaceholder) Then
                _editors.Add(GetUserEmploymentPlaceholder)
            End If
        End Sub

        ''' <summary>
        ''' Same once-only placeholder insertion, for the creator list.
        ''' </summary>
        Public Sub AddCreatorUserEmploymentPlaceholder()
            If Creators Is Nothing Then
                Creators = New ObservableCollection(Of Models.TaskManagement.Employment)
            End If
            If Not Creators.Select(Function(s) s.UID).Contains(Models.TaskManagement.SmartView.UserEmploymentIDPlaceholder) Then
                _creators.Add(GetUserEmploymentPlaceholder)
            End If
        End Sub

        ''' <summary>
        ''' Same once-only placeholder insertion, for the observer list, which may still need
        ''' creating.
        ''' </summary>
        Public Sub AddObserverUserEmploymentPlaceholder()
            If Observers Is Nothing Then
                Observers = New ObservableCollection(Of Models.TaskManagement.Employment)
            End If
            If Not Observers.Select(Function(s) s.UID).Contains(Models.TaskManagement.SmartView.UserEmploymentIDPlaceholder) Then
                _observers.Add(GetUserEmploymentPlaceholder)
            End If
        End Sub

        ''' <summary>
        ''' Builds a fresh entry on each call, setting only UID and Name; Name is Nothing without a
        ''' localization service. GetSelected saves the entry as its UID, and GetEmploymentData
        ''' turns that UID back into this entry.
        ''' </summary>
        Private Function GetUserEmploymentPlaceholder() As Models.TaskManagement.Employment

            Dim placeHolder As New Models.TaskManagement.Employment() With {.UID = Models.TaskManagement.SmartView.UserEmploymentIDPlaceholder}
            placeHolder.Name = _localizationService?.UserEmploymentPlaceholder
            Return placeHolder

        End Function

        ''' <summary>
        ''' Same selection-and-convert steps as AddEditors, for the employment list that
        ''' GetSmartView saves in full.
        ''' </summary>
        Public Sub AddEmployment()
            If _selectEmploymentCommand IsNot Nothing Then
                Dim ids As IEnumerable(Of Guid) = _employments.Select(Function(s) s.UID)
                Dim employments = _selectEmploymentCommand.GetEmployments(ids, True, Nothing, Nothing)
                If employments IsNot Nothing AndAlso employments.Count > 0 Then
                    For Each employment In employments
                        _employments.Add(New Models.TaskManagement.Employment() With {
                                        .Category = employment.Category,
                                        .DepartmentColor = employment.DepartmentColor,
                                        .DepartmentShortName = employment.DepartmentShortname,
                                        .FactoryColor = employment.BusinessColor,
                                        .FactoryShortName = employment.BusinessShortname,
                                        .Gender = employment.Gender,
                                        .Icon = employment.EmployeeFoto,
                                        .IsSelected = True,
                                        .Name = employment.EmployeeName,
                                        .UID = employment.EmploymentUID
                                            })
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes one team from the command and appends it unless a team with the same TeamUID is
        ''' already listed.
        ''' </summary>
        Public Sub AddTeam()
            If _selectTeamCommand IsNot Nothing Then
                Dim team As Models.Organization.Team = _selectTeamCommand.GetTeam
                If Not _teams.Select(Function(s) s.TeamUID).Contains(team.TeamUID) Then
                    _teams.Add(team)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates a new Entities context for each direct query; GetEmploymentData disposes every
        ''' one it opens through Using.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Supplies the choice lists and the view records, and commits them through SaveChanges.
        ''' </summary>
        Private ReadOnly _repository As ITaskUnitOfWork
        ''' <summary>
        ''' These restrict which factories and departments are offered. After the constructor
        ''' neither is ever Nothing.
        ''' </summary>
        Private ReadOnly _filterFactories As IEnumerable(Of Guid)
        Private ReadOnly _filterDepartments As IEnumerable(Of Guid)
        ''' <summary>
        ''' The view being edited. For a new view it stays Nothing until the first SaveAsync stores
        ''' the built view here, so a second save updates that view instead of creating another.
        ''' </summary>
        Private _createdSmartView As SmartView
        ''' <summary>
        ''' The current user's employment. It scopes the project folders and becomes the record's
        ''' owner when OnlyMe is set.
        ''' </summary>
        Private ReadOnly _employmentUID As Guid
        Private ReadOnly _selectEmploymentCommand As ISelectEmploymentCommand
        Private ReadOnly _localizationService As Services.IViewModelStringsService
        Private ReadOnly _selectTeamCommand As ISelectTeamCommand

        ''' <summary>
        ''' Runs on a worker task started by LoadDataAsync and only reads data. Everything comes
        ''' back in one SmartViewLoadResults, so the properties can be set afterwards on the
        ''' awaiting context. People and teams are loaded only when editing; for a new view those
        ''' fields stay Nothing, which SetSmartViewData never reads because it exits first.
        ''' </summary>
        Private Function GetData() As SmartViewLoadResults
            Dim x As New SmartViewLoadResults() With {
                    .Actualities = GetActualities(),
                    .Contexts = GetContexts(),
                    .Departments = GetDepartments(),
                    .Factories = GetFactories(),
                    .Intervals = GetIntervals(),
                    .PinTypes = GetPinTypes(),
                    .Projects = GetProjects(),
                    .States = GetStates(),
                    .Tags = GetTags(),
                    .Types = GetTypes()
                    }
            If _createdSmartView IsNot Nothing Then
                x.Creators = GetEmploymentData(_createdSmartView.FilterCreators)
                x.Editors = GetEmploymentData(_createdSmartView.FilterEditors)
                x.Observers = GetEmploymentData(_createdSmartView.FilterObservers)
                x.Employments = GetEmploymentData(_createdSmartView.Employments)
                x.Teams = GetTeams(_createdSmartView.Teams)
            End If
            Return x
        End Function

        ''' <summary>
        ''' The saved employments of a view, checked; the user's placeholder, which stands in no
        ''' table, comes back as the placeholder entry.
        ''' </summary>
        Private Function GetEmploymentData(ids As IEnumerable(Of Guid)) As List(Of Models.TaskManagement.Employment)
            ' The HashSet drops duplicate UIDs, and the If turns a Nothing list into an empty one.
            Dim wanted As New HashSet(Of Guid)(If(ids, New Guid() {}))
            Dim result As New List(Of Models.TaskManagement.Employment)
            ' The placeholder UID is taken out before querying, since the employment table is not
            ' searched for it, and its entry is put first in the result.
            If wanted.Remove(Models.TaskManagement.SmartView.UserEmploymentIDPlaceholder) Then result.Add(GetUserEmploymentPlaceholder)
            ' Avoids opening a context when only the placeholder, or nothing at all, was
            ' requested.
            If wanted.Count = 0 Then Return result
            Using context = _contextFactory.Invoke()
                ' Projects only the needed columns in the query, then materializes them with
                ' ToList, so that String.Join and the enum cast run in memory rather than in the
                ' query. The name joins family and given name and skips empty parts: ("A", "B")
                ' gives "A, B", and ("A", "") gives "A". UIDs without a matching row drop out
                ' silently.
                result.AddRange(context.ADR_BeschäftigungenSet.Where(Function(x) wanted.Contains(x.BeschäftigungUID)).Select(Function(x) New With {x.BeschäftigungUID, x.Mitarbeiterkategorie, x.ADR.Name, x.ADR.Vorname, x.ADR.Kürzel, x.ADR.Geschlecht}).ToList.
                    Select(Function(x) New Models.TaskManagement.Employment With {
                        .UID = x.BeschäftigungUID,
                        .Name = String.Join(", ", {x.Name, x.Vorname}.Where(Function(n) Not String.IsNullOrEmpty(n))),
                        .ShortName = x.Kürzel,
                        .Category = CType(x.Mitarbeiterkategorie, HumanResourcesEnums.MitarbeiterKategorie),
                        .Gender = x.Geschlecht,
                        .IsSelected = True}))
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Loads the teams whose TeamUID is in the saved list; a Nothing list is treated as empty.
        ''' </summary>
        Private Function GetTeams(ids As IEnumerable(Of Guid)) As List(Of Models.Organization.Team)
            Dim teamIds As IEnumerable(Of Guid) = If(ids, New Guid() {})
            Return _repository.Teams.GetItems(New Query(Of Models.Organization.Team)(Function(s) teamIds.Contains(s.TeamUID))).ToList
        End Function

        ''' <summary>
        ''' Lists the allowed factories as name and UID pairs. The ids are passed to the repository
        ''' as they are, even when empty.
        ''' </summary>
        Private Function GetFactories() As List(Of NameValuePair(Of Guid))
            Dim ids As IEnumerable(Of Guid) = If(_filterFactories, New Guid() {})
            Dim data = _repository.Businesses.GetBusinesses(ids, False, False)
            Dim x = data.Select(Function(s) New NameValuePair(Of Guid) With {.Name = s.Name, .Value = s.BusinessUID}).ToList
            ' The leading Guid.Empty entry is the value FactoryUID holds for no specific factory,
            ' which matches the default of _factory.
            x.Insert(0, New NameValuePair(Of Guid)("Alle", Guid.Empty))
            Return x
        End Function

        ''' <summary>
        ''' Without a department filter this returns an empty list, so no departments are offered,
        ''' not even "Alle".
        ''' </summary>
        Private Function GetDepartments() As List(Of Department)
            If _filterDepartments Is Nothing OrElse _filterDepartments.Count = 0 Then Return New List(Of Department)
            Dim data = _repository.Departments.GetDepartments(_filterDepartments, False, False).Select(Function(d) New Department With {.DepartmentUID = d.DepartmentUID, .Name = d.Name, .Businesses = d.Businesses}).ToList
            ' The "Alle" entry lists Guid.Empty as its business, so the filter in the FactoryUID
            ' setter keeps it for every factory.
            data.Insert(0, New Department With {.DepartmentUID = Guid.Empty, .Businesses = {Guid.Empty}, .Name = "Alle"})
            Return data
        End Function

        Private Function GetProjects() As List(Of Models.TaskManagement.FilterData)
            ' The saved project selection, or an empty set for a new view.
            Dim ids As HashSet(Of Guid) = If(_createdSmartView?.FilterProjects, New HashSet(Of Guid))
            ' Lists the current employment's folders, ordered by prefix, number, suffix and then
            ' name. For a new view every folder starts selected; when editing, only the saved
            ' folders are selected. Unlike contexts, states and types, the project list has no
            ' leading "Ohne" entry.
            Return _repository.TaskFolders.GetEmploymentFolders(_employmentUID).OrderBy(Function(x) x.IdPrefix).ThenBy(Function(x) x.Id).ThenBy(Function(x) x.IdSuffix).ThenBy(Function(x) x.Name).Select(Function(x) New Models.TaskManagement.FilterData With {
                                             .Color = x.Color,
                                             .Icon = x.Symbol,
                                             .IsSelected = _createdSmartView Is Nothing OrElse ids.Contains(x.ProjectUID),
                                             .LongName = x.Name,
                                             .Name = x.Name,
                                             .ParentUID = x.ParentUID,
                                             .UID = x.ProjectUID}).ToList
        End Function

        ''' <summary>
        ''' Builds a leading "Ohne" entry with UID Guid.Empty, followed by the current contexts
        ''' ordered by SortId and then name.
        ''' </summary>
        Private Function GetContexts() As List(Of Models.TaskManagement.FilterData)

            Dim ids As HashSet(Of Guid) = If(_createdSmartView?.FilterContexts, New HashSet(Of Guid))
            Dim result As New List(Of Models.TaskManagement.FilterData)
            ' For a new view, ids is empty, so "Ohne" and every context start selected. With a
            ' saved filter {C1}, only C1 is selected. With a saved empty filter, UseContexts is
            ' off and only "Ohne" is selected, but that state is not saved while the flag stays
            ' off.
            result.Add(New Models.TaskManagement.FilterData With {.UID = Guid.Empty, .IsSelected = ids.Count = 0 OrElse ids.Contains(Guid.Empty), .Name = "Ohne", .LongName = "Ohne Kontext"})
            Dim data = _repository.TaskContext.GetCurrentContexts(False)
            result.AddRange(data.OrderBy(Function(cont) cont.SortId).ThenBy(Function(cont) cont.Name).
                    Select(Function(cont) New Models.TaskManagement.FilterData With {
                    .Color = cont.Color,
                    .Icon = cont.Icon,
                    .IsSelected = _createdSmartView Is Nothing OrElse ids.Contains(cont.ContextUID),
                    .LongName = cont.Name,
                    .Name = cont.Shortname,
                    .ParentUID = cont.ParentUID,
                    .SymbolUID = cont.SymbolUID,
                    .UID = cont.ContextUID
                        }))
            Return result
        End Function

        ''' <summary>
        ''' A fixed two-entry list that pairs labels with the Past and Future directions of a time
        ''' range.
        ''' </summary>
        Private Function GetActualities() As List(Of NameValuePair(Of TimeRangeActualities))
            Return New List(Of NameValuePair(Of TimeRangeActualities)) From {
                            New NameValuePair(Of TimeRangeActualities)("Letzte", TimeRangeActualities.Past),
                            New NameValuePair(Of TimeRangeActualities)("Kommende", TimeRangeActualities.Future)}
        End Function

        ''' <summary>
        ''' A fixed four-entry list of range units, ordered from days to years.
        ''' </summary>
        Private Function GetIntervals() As List(Of NameValuePair(Of TimeRangeIntervals))
            Return New List(Of NameValuePair(Of TimeRangeIntervals)) From {
                        New NameValuePair(Of TimeRangeIntervals)("Tage", TimeRangeIntervals.Days),
                        New NameValuePair(Of TimeRangeIntervals)("Wochen", TimeRangeIntervals.Weeks),
                        New NameValuePair(Of TimeRangeIntervals)("Monate", TimeRangeIntervals.Months),
                        New NameValuePair(Of TimeRangeIntervals)("Jahre", TimeRangeIntervals.Years)
                        }
        End Function

        ''' <summary>
        ''' Pin types differ from the other filters: selection comes only from saved UIDs. For a new
        ''' view, neither "Ohne" nor any pin type starts selected.
        ''' </summary>
        Private Function GetPinTypes() As List(Of Models.TaskManagement.FilterData)

            Dim ids As HashSet(Of Guid) = If(_createdSmartView?.FilterPinTypes, New HashSet(Of Guid))
            Dim result As New List(Of Models.TaskManagement.FilterData)
            result.Add(New Models.TaskManagement.FilterData With {.UID = Guid.Empty, .IsSelected = ids.Contains(Guid.Empty), .Name = "Ohne", .LongName = "Ohne Pin"})
            result.AddRange(_repository.Types.GetTypes(HumanResourcesEnums.TypTypen.BPForYou, False, Nothing).OrderBy(Function(t) t.SortId).ThenBy(Function(t) t.Name).
                    Select(Function(t) New Models.TaskManagement.FilterData With {
                    .Color = t.Color,
                    .Icon = t.Icon,
                    .IsSelected = ids.Contains(t.TypeUID),
                    .LongName = t.Name,
                    .Name = t.Shortname,
                    .SymbolUID = t.SymbolUID,
                    .UID = t.TypeUID}))
            Return result
        End Function

        Private Function GetStates() As List(Of Models.TaskManagement.FilterData)

            ' The saved state selection, or an empty set for a new view.
            Dim ids As HashSet(Of Guid) = If(_createdSmartView?.FilterStates, New HashSet(Of Guid))
            Dim result As New List(Of Models.TaskManagement.FilterData)
            ' "Ohne" is selected when nothing was saved or when Guid.Empty is among the saved
            ' UIDs.
            result.Add(New Models.TaskManagement.FilterData With {.UID = Guid.Empty, .IsSelected = ids.Count = 0 OrElse ids.Contains(Guid.Empty), .Name = "Ohne", .LongName = "Ohne Status"})
            ' For a new view, states whose InternalValue is 30 or 40 start unselected. For an
            ' edited view only the saved UIDs count. For example, in a new view a state with value
            ' 10 starts selected and one with value 30 does not.
            Dim deactivatedIDs As New HashSet(Of Integer) From {30, 40}
            result.AddRange(_repository.States.GetStates(HumanResourcesEnums.StatuswerteTypen.BPForYou, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).
                    Select(Function(x) New Models.TaskManagement.FilterData With {
                        .Hotkey = x.Hotkey,
                        .HotkeyModifiers = x.HotkeyModifiers,
                        .IsSelected = (_createdSmartView Is Nothing AndAlso Not deactivatedIDs.Contains(x.InternalValue)) OrElse ids.Contains(x.StateUID),
                        .Name = x.ShortName,
                        .LongName = x.Name,
                        .SymbolUID = x.SymbolUID,
                        .UID = x.StateUID,
                        .Icon = x.Icon}))
            Return result
        End Function

        ''' <summary>
        ''' Built like the other filter lists, but every entry, including "Ohne", always starts
        ''' selected, and no saved selection is read.
        ''' </summary>
        Private Function GetTags() As List(Of Models.TaskManagement.FilterData)
            Dim result As New List(Of Models.TaskManagement.FilterData)
            result.Add(New Models.TaskManagement.FilterData With {.UID = Guid.Empty, .IsSelected = True, .Name = "Ohne", .LongName = "Ohne Tags"})
            result.AddRange(_repository.Tags.GetTags(False, New Guid() {}).Select(
                          Function(x) New Models.TaskManagement.FilterData With {
                              .UID = x.TagUID,
                              .IsSelected = True,
                              .LongName = x.Name,
                              .Name = x.Name,
                              .ParentUID = x.ParentUID
                              }).ToList
            )
            Return result
        End Function

        Private Function GetTypes() As List(Of Models.TaskManagement.FilterData)

            ' The saved type selection, or an empty set for a new view. The leading "Keiner" entry
            ' follows the same rule as "Ohne" for contexts.
            Dim ids As HashSet(Of Guid) = If(_createdSmartView?.FilterTypes, New HashSet(Of Guid))
            Dim result As New List(Of Models.TaskManagement.FilterData)
            result.Add(New Models.TaskManagement.FilterData With {.UID = Guid.Empty, .IsSelected = ids.Count = 0 OrElse ids.Contains(Guid.Empty), .Name = "Keiner", .LongName = "Kein Typ"})
            ' Every type entry below gets this same fixed ParentUID.
            Dim MACCID As Guid = New Guid("11111111-1111-1111-1111-111111111111")
            result.AddRange(_repository.Types.GetTypes(HumanResourcesEnums.TypTypen.Aufgabe, False, Nothing).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).
                    Select(Function(x) New Models.TaskManagement.FilterData With {
                        .Icon = x.Icon,
                        .IsSelected = _createdSmartView Is Nothing OrElse ids.Contains(x.TypeUID),
                        .LongName = x.Name,
                        .Name = x.Shortname,
                        .ParentUID = MACCID,
                        .SymbolUID = x.SymbolUID,
                        .UID = x.TypeUID
                            }))
            Return result
        End Function

        ''' <summary>
        ''' Each branch reads a range only while its flag is on. SetSmartViewData sets each flag
        ''' only when the matching range exists and calls this method only after setting them, so
        ''' every range read here is non-null.
        ''' </summary>
        Private Sub SetTimeRanges()
            If _useDeadline Then
                DeadlineActuality = _createdSmartView.DeadlineRange.Actuality
                DeadlineInterval = _createdSmartView.DeadlineRange.Interval
                DeadlineIntervalValue = _createdSmartView.DeadlineRange.Value
            End If
            If _uselastChange Then
                LastChangeActuality = _createdSmartView.LastChangeRange.Actuality
                LastChangeInterval = _createdSmartView.LastChangeRange.Interval
                LastChangeIntervalValue = _createdSmartView.LastChangeRange.Value
            End If
            If _useReminder Then
                ReminderActuality = _createdSmartView.ReminderRange.Actuality
                ReminderInterval = _createdSmartView.ReminderRange.Interval
                ReminderIntervalValue = _createdSmartView.ReminderRange.Value
            End If
        End Sub

        ''' <summary>
        ''' Finds the view record by the smart view's ViewUID, or creates and registers a new one,
        ''' then copies the header data and the smart view's JSON into it. SaveAsync runs this on a
        ''' worker task and commits afterwards.
        ''' </summary>
        Private Sub UpdateView(smartView As SmartView)
            Dim view As Models.Common.View = _repository.Views.GetView(smartView.ViewUID)
            If view Is Nothing Then
                view = New Models.Common.View
                _repository.Views.Add(view)
            End If
            ' With OnlyMe set, BusinessUID and DepartmentUID become Guid.Empty and EmploymentUID
            ' becomes the current employment. Without it, the factory and department are saved and
            ' EmploymentUID is Guid.Empty. SetSmartViewData reads OnlyMe back as EmploymentUID <>
            ' Guid.Empty.
            view.BusinessUID = If(_onlyMe, Guid.Empty, _factory)
            view.Color = _color.ToArgb
            view.DepartmentUID = If(_onlyMe, Guid.Empty, _department)
            view.EmploymentUID = If(_onlyMe, _employmentUID, Guid.Empty)
            view.Name = _name
            view.SerializationType = HumanResourcesEnums.ViewSerializations.JSON
            view.Shortname = _shortName
            view.SortId = _sortId
            view.Type = HumanResourcesEnums.ViewTypes.SmartView
            ' The whole SmartView, including filters and ranges, is serialized with Json.NET after
            ' GetSmartView has filled it, and SerializationType records the format.
            view.ViewData = JsonConvert.SerializeObject(smartView)
            ' For a new record this carries the UID created in GetSmartView; for an existing
            ' record it rewrites the same value.
            view.ViewUID = smartView.ViewUID
            _repository.Views.MarkAsChanged(view)
        End Sub

        ''' <summary>
        ''' Reuses the edited view object and changes it in place, or creates one with a new
        ''' ViewUID, then overwrites every field from the current state. The filter sets are rebuilt
        ''' on each call, so no earlier selection survives.
        ''' </summary>
        Private Function GetSmartView() As SmartView
            Dim smartView = If(_createdSmartView, New SmartView With {.ViewUID = Guid.NewGuid})
            With smartView
                .Name = _name
                .Color = _color.ToArgb
                .ShortName = _shortName
                .SortId = _sortId
                .TaskGrouping = _taskGrouping
                .TaskSelection = _taskSelection
                ' Employments and teams are saved in full, whatever the Use flags say.
                .Employments = New HashSet(Of Guid)(GetSelected(_employments))
                .Teams = New HashSet(Of Guid)(_teams.Select(Function(s) s.TeamUID))
                ' A disabled filter is stored as an empty set, not as Nothing, and reloading reads
                ' an empty set as the flag being off.
                .FilterContexts = New HashSet(Of Guid)(If(_useContexts, GetSelected(_contexts), New Guid() {}))
                .FilterCreators = New HashSet(Of Guid)(If(_useCreators, GetSelected(_creators), New Guid() {}))
                .FilterEditors = New HashSet(Of Guid)(If(_useEditors, GetSelected(_editors), New Guid() {}))
                .FilterObservers = New HashSet(Of Guid)(If(_useObservers, GetSelected(_observers), New Guid() {}))
                .FilterPinTypes = New HashSet(Of Guid)(If(_usePinTypes, GetSelected(_pinTypes), New Guid() {}))
                .FilterProjects = New HashSet(Of Guid)(If(_useProjects, GetSelected(_projects), New Guid() {}))
                .FilterStates = New HashSet(Of Guid)(If(_useStates, GetSelected(_states), New Guid() {}))
                .FilterTypes = New HashSet(Of Guid)(If(_useTypes, GetSelected(_types), New Guid() {}))
                ' A disabled range is stored as Nothing, which SetSmartViewData reads as the flag
                ' being off. The values entered in the disabled range are not saved.
                .DeadlineRange = If(_useDeadline, New TimeRange With {.Actuality = _deadlineActuality, .Interval = _deadlineInterval, .Value = _deadlineIntervalValue}, Nothing)
                .LastChangeRange = If(_uselastChange, New TimeRange With {.Actuality = _lastChangeActuality, .Interval = _lastChangeInterval, .Value = _lastChangeIntervalValue}, Nothing)
                .ReminderRange = If(_useReminder, New TimeRange With {.Actuality = _reminderActuality, .Interval = _reminderInterval, .Value = _reminderIntervalValue}, Nothing)
            End With
            Return smartView
        End Function

        ''' <summary>
        ''' For filter lists, only entries whose IsSelected is set count. A Nothing list gives
        ''' Nothing.
        ''' </summary>
        Private Function GetSelected(filters As IEnumerable(Of Models.TaskManagement.FilterData)) As IEnumerable(Of System.Guid)
            If filters Is Nothing Then Return Nothing
            Return filters.Where(Function(x) x.IsSelected).Select(Function(x) x.UID).ToList
        End Function

        ''' <summary>
        ''' For people lists, every entry's UID counts, whatever its IsSelected.
        ''' </summary>
        Private Function GetSelected(filters As IEnumerable(Of Models.TaskManagement.Employment)) As IEnumerable(Of System.Guid)
            If filters Is Nothing Then Return Nothing
            Return filters.Select(Function(x) x.UID).ToList
        End Function

        ''' <summary>
        ''' A plain carrier, so that GetData can run on a worker task and return every list at once.
        ''' The people and team fields stay Nothing for a new view.
        ''' </summary>
        Private Class SmartViewLoadResults
            Public Actualities As List(Of NameValuePair(Of TimeRangeActualities))
            Public Contexts As List(Of Models.TaskManagement.FilterData)
            Public Departments As List(Of Department)
            Public Factories As List(Of NameValuePair(Of Guid))
            Public Intervals As List(Of NameValuePair(Of TimeRangeIntervals))
            Public PinTypes As List(Of Models.TaskManagement.FilterData)
            Public Projects As List(Of Models.TaskManagement.FilterData)
            Public States As List(Of Models.TaskManagement.FilterData)
            Public Tags As List(Of Models.TaskManagement.FilterData)
            Public Types As List(Of Models.TaskManagement.FilterData)
            Public Creators As List(Of Models.TaskManagement.Employment)
            Public Editors As List(Of Models.TaskManagement.Employment)
            Public Observers As List(Of Models.TaskManagement.Employment)
            Public Employments As List(Of Models.TaskManagement.Employment)
            Public Teams As List(Of Models.Organization.Team)
        End Class

        ''' <summary>
        ''' IsBusy is set for the whole load and reset in Finally, even on failure. GetData runs on
        ''' a worker task, and after the Await the lists are assigned on the awaiting context.
        ''' _departments must be set before SetSmartViewData assigns FactoryUID, whose setter
        ''' filters that list.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task
            Try
                IsBusy = True
                Dim data = Await Task.Factory.StartNew(Function() GetData)
                Actualities = data.Actualities
                Contexts = data.Contexts
                ' Assigned to the field rather than to Departments, so the visible subset appears
                ' only once FactoryUID changes.
                _departments = data.Departments
                Factories = data.Factories
                Intervals = data.Intervals
                PinTypes = data.PinTypes
                Projects = data.Projects
                States = data.States
                Types = data.Types

                Await SetSmartViewData(data)
            Catch ex As Exception
                Throw ex
            Finally
                IsBusy = False
            End Try
        End Function

        ''' <summary>
        ''' Does nothing for a new view. Otherwise it copies the header fields, people and flags
        ''' from the edited view, then the time ranges, and finally reads the stored view record for
        ''' owner, factory and department.
        ''' </summary>
        Private Async Function SetSmartViewData(data As SmartViewLoadResults) As Task
            If _createdSmartView Is Nothing Then Exit Function
            ViewName = _createdSmartView.Name
            ViewShortName = _createdSmartView.ShortName
            ViewColor = Color.FromArgb(_createdSmartView.Color)
            ViewSortId = _createdSmartView.SortId
            Creators = New ObservableCollection(Of Models.TaskManagement.Employment)(If(data.Creators, New List(Of Models.TaskManagement.Employment)))
            Editors = New ObservableCollection(Of Models.TaskManagement.Employment)(If(data.Editors, New List(Of Models.TaskManagement.Employment)))
            Observers = New ObservableCollection(Of Models.TaskManagement.Employment)(If(data.Observers, New List(Of Models.TaskManagement.Employment)))
            TaskGrouping = _createdSmartView.TaskGrouping
            TaskSelection = _createdSmartView.TaskSelection
            ' Each flag is on only when its saved set is non-empty: FilterStates {S1} turns
            ' UseStates on, while an empty or Nothing set turns it off.
            UseContexts = (_createdSmartView.FilterContexts IsNot Nothing AndAlso _createdSmartView.FilterContexts.Count > 0)
            UseCreators = (_createdSmartView.FilterCreators IsNot Nothing AndAlso _createdSmartView.FilterCreators.Count > 0)
            UseDeadline = (_createdSmartView.DeadlineRange IsNot Nothing)
            UseEditors = (_createdSmartView.FilterEditors IsNot Nothing AndAlso _createdSmartView.FilterEditors.Count > 0)
            UseLastChange = (_createdSmartView.LastChangeRange IsNot Nothing)
            UseObservers = (_createdSmartView.FilterObservers IsNot Nothing AndAlso _createdSmartView.FilterObservers.Count > 0)
            UsePinTypes = (_createdSmartView.FilterPinTypes IsNot Nothing AndAlso _createdSmartView.FilterPinTypes.Count > 0)
            UseProjects = (_createdSmartView.FilterProjects IsNot Nothing AndAlso _createdSmartView.FilterProjects.Count > 0)
            UseReminder = (_createdSmartView.ReminderRange IsNot Nothing)
            UseStates = (_createdSmartView.FilterStates IsNot Nothing AndAlso _createdSmartView.FilterStates.Count > 0)
            UseTypes = (_createdSmartView.FilterTypes IsNot Nothing AndAlso _createdSmartView.FilterTypes.Count > 0)
            Employments = New ObservableCollection(Of Models.TaskManagement.Employment)(If(data.Employments, New List(Of Models.TaskManagement.Employment)))
            Teams = New ObservableCollection(Of Models.Organization.Team)(If(data.Teams, New List(Of Models.Organization.Team)))
            ' Must follow the flag assignments above, since it fills only the ranges whose flag is
            ' on.
            SetTimeRanges()
            ' The view record, not the SmartView JSON, holds the owner, factory and department, so
            ' the record is fetched on a worker task.
            Dim v = Await Task.Run(Function() _repository.Views.GetView(_createdSmartView.ViewUID))
            If v IsNot Nothing Then
                OnlyMe = (v.EmploymentUID <> Guid.Empty)
                ' FactoryUID is set before DepartmentUID so that the department list is filtered
                ' for the factory first. When BusinessUID equals the current factory, for example
                ' Guid.Empty on a fresh instance, the setter does nothing and Departments keeps
                ' its earlier value.
                FactoryUID = v.BusinessUID
                DepartmentUID = v.DepartmentUID
            End If
        End Function

        ''' <summary>
        ''' IsBusy is set while saving and reset in Finally. GetSmartView reads the fields on the
        ''' calling thread, and its result is kept in _createdSmartView so later saves reuse its
        ''' ViewUID. UpdateView runs on a worker task, and SaveChanges then commits on the awaiting
        ''' context. If SaveChanges throws, _createdSmartView already holds the new state.
        ''' </summary>
        Public Async Function SaveAsync() As Task
            Try
                IsBusy = True
                _createdSmartView = GetSmartView()
                Await Task.Factory.StartNew(Sub() UpdateView(_createdSmartView))
                _repository.SaveChanges()
            Catch ex As Exception
                Throw ex
            Finally
                IsBusy = False
            End Try
        End Function

    End Class

End Namespace
