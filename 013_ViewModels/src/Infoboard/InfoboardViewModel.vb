' Drives an information-board screen. It loads employees, events with their agenda items, info
' items, weekly plans with absences, presences, resource reservations and tasks from one
' unit-of-work repository inside a background task, then publishes the results through
' change-notifying properties. Department entries in Departments filter employees, plans and
' reservations locally from the last loaded data, without querying again. Changing the selected
' day reloads the day-bound data and reloads plans only when the week changes. A login code picks
' an employee, who may then mark the selected task as done. An inactivity tracker, restarted by
' user actions, calls RestoreDefaults once its threshold is reached, which logs out and resets the
' day and the department selection.
Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports ViewModels.Infoboard.Queries
Imports Models
Imports Models.Assignment
Imports Models.Common
Imports Models.Infoboard
Imports Models.Repositories
Imports Models.TaskManagement
Imports ViewModels.Common
Imports ViewModels.Infoboard.Commands
Imports ViewModels.IO.Commands
Imports ViewModels.Services
Imports ViewModels.Tasks

Namespace Infoboard
''' <summary>
''' Gets OnPropertyChanged and the IsBusy flag, which every load method sets around its background
''' work, from ViewModelBase.
''' </summary>
Public Class InfoboardViewModel
    Inherits ViewModelBase

#Region "Fields"

    ''' <summary>
    ''' Serves every query and the task-state save. The load methods call it from inside
    ''' Task.Factory.StartNew, so it is used off the calling thread.
    ''' </summary>
    Private _repository As IInfoboardUnitOfWork
    Private ReadOnly _exceptionHandler As IExceptionHandler
    Private ReadOnly _locationService As IViewModelStringsService
    Private ReadOnly _inactivityViewModel As InactivityViewModel
    ''' <summary>
    ''' The department filter list. Each entry's IsSelected decides which employees, plans and
    ''' reservations stay visible; the setter hooks each entry's change event.
    ''' </summary>
    Private _departments As List(Of FilterData(Of Guid))
    ''' <summary>
    ''' Never null after construction or after the setter runs, because null input becomes an empty
    ''' list. It is passed to every repository query.
    ''' </summary>
    Private _filterBusinesses As List(Of Guid)
    Private _filterDepartments As List(Of Guid)
    Private _minimumPlanState As PlanStatus
    ''' <summary>
    ''' Holds the date part only, starting at today. It drives employees, events, info items, plans
    ''' and tasks, while _reservationsDay can move on its own.
    ''' </summary>
    Private _selectedDay As Date = Date.Now.Date
    ''' <summary>
    ''' Unfiltered load result. Employees is the department-filtered view of it and is rebuilt by
    ''' SetFilteredEmployees.
    ''' </summary>
    Private _allEmployees As IEnumerable(Of Employee)
    Private _employees As IEnumerable(Of Employee)
    Private _events As ReadOnlyCollection(Of [Event])
    Private _selectedEvent As [Event]
    ''' <summary>
    ''' Agenda items for all loaded events. SetEventTops cuts this down to those of SelectedEvent.
    ''' </summary>
    Private _allEventTops As List(Of EventTop)
    Private _eventTops As ReadOnlyCollection(Of EventTop)
    Private _selectedEventTop As EventTop
    Private _infoItems As IEnumerable(Of InfoItem)
    Private _selectedInfoItem As InfoItem
    Private _loginCode As String
    Private _loggedInEmployee As Employee
    Private _planAbsences As IEnumerable(Of Absence)
    ''' <summary>
    ''' Unfiltered plans of the whole week; Plans holds the department-filtered subset.
    ''' </summary>
    Private _allPlans As IEnumerable(Of Plan)
    Private _filteredPlans As IEnumerable(Of Plan)
    Private _selectedPlan As Plan
    Private _presences As IEnumerable(Of PresenceListEntry)
    Private _reservationsDay As Date = Date.Now.Date
    ''' <summary>
    ''' Unfiltered reservations for _reservationsDay; Reservations holds the filtered subset.
    ''' </summary>
    Private _allReservations As IEnumerable(Of ReservedResources)
    Private _reservations As IEnumerable(Of ReservedResources)
    Private _selectedReservation As ReservedResources
    Private _showDoneTasks As Boolean
    ''' <summary>
    ''' Only LoadDataAsync fills this. Until then it is Nothing, which keeps CanSetTaskDoneState
    ''' false.
    ''' </summary>
    Private _defaultTaskDoneState As State
    Private _tasks As ObservableCollection(Of Task)
    Private _selectedTask As Task
    ''' <summary>
    ''' Starts as True, so the screen shows the source as reachable until
    ''' CheckDataSourceAvailablityAsync has run.
    ''' </summary>
    Private _isDataSourceAvailable As Boolean = True
    Private _dataSourceChecked As Date
    Private ReadOnly _getVirtualKeyboardTextCommand As IGetVirtualKeyboardTextCommand
    Private ReadOnly _showInfoItemDocumentCommand As IShowInfoItemDocumentCommand
    Private ReadOnly _printTaskCommand As IPrintTaskCommand
    Private _programId As Integer
    Private _lastInfoboardRefresh As Date

#End Region

    ''' <summary>
    ''' Only the repository is required. Exception handler and strings service are always used
    ''' through ?., so they may be Nothing. Each optional command left out turns its feature off:
    ''' ShowInfoItem returns early, CanPrintTask and CanGetVirtualKeyboardTextForLogin report false.
    ''' </summary>
    Sub New(
           repository As IInfoboardUnitOfWork,
           exceptionHandler As IExceptionHandler,
           locationService As IViewModelStringsService,
           filterBusinesses As IEnumerable(Of Guid),
           filterDepartments As IEnumerable(Of Guid),
           inactivityIndicator As IInactivityIndicator,
           minimumPlanState As PlanStatus,
           programId As Integer,
           Optional ByVal showInfoItemDocumentCommand As IShowInfoItemDocumentCommand = Nothing,
           Optional ByVal printTaskCommand As IPrintTaskCommand = Nothing, Optional getVirtualKeyboardTextCommand As IGetVirtualKeyboardTextCommand = Nothing)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _exceptionHandler = exceptionHandler
        _locationService = locationService
        ' A null filter becomes an empty list, so queries always get a collection and never
        ' Nothing.
        _filterBusinesses = If(filterBusinesses, {}).ToList()
        _filterDepartments = If(filterDepartments, {}).ToList()
        _minimumPlanState = minimumPlanState
        _programId = programId
        ' Passes 30 as the inactivity threshold. RestoreDefaults is wired to the resulting event
        ' on the next line.
        _inactivityViewModel = New InactivityViewModel(inactivityIndicator, 30)
        AddHandler _inactivityViewModel.InactivityThresholdReached, AddressOf RestoreDefaults
        _printTaskCommand = printTaskCommand
        _showInfoItemDocumentCommand = showInfoItemDocumentCommand
        _getVirtualKeyboardTextCommand = getVirtualKeyboardTextCommand
    End Sub

    ''' <summary>
    ''' Call this when the screen is discarded. The tracker's event holds a delegate to this
    ''' instance, so it stays reachable until the handler is removed and the tracker is cleaned up.
    ''' </summary>
    Public Sub CleanUp()
        RemoveHandler _inactivityViewModel.InactivityThresholdReached, AddressOf RestoreDefaults
        _inactivityViewModel.CleanUp()
    End Sub

#Region "Props"

    Public ReadOnly Property InactivityViewModel As InactivityViewModel
        Get
            Return _inactivityViewModel
        End Get
    End Property

    Public Property Departments As List(Of FilterData(Of Guid))
        Get
            Return _departments
        End Get
        Set(value As List(Of FilterData(Of Guid)))
            ' Reassigning the same list does nothing. A different list first has its old entries
            ' unhooked, so entries that were replaced no longer trigger filtering.
            If Object.Equals(_departments, value) Then Exit Property
            If _departments IsNot Nothing Then
                For Each item In _departments
                    RemoveHandler item.IsSelectedChanged, AddressOf Department_IsSelectedChanged
                Next
            End If
            ' Assigning a list does not refilter by itself. LoadDataAsync calls
            ' SetFilteredEmployees and the other filters after setting Departments.
            _departments = value
            OnPropertyChanged()
            If _departments Is Nothing Then Exit Property
            For Each item In _departments
                AddHandler item.IsSelectedChanged, AddressOf Department_IsSelectedChanged
            Next
        End Set
    End Property

    Public Property FilterBusinesses As IEnumerable(Of Guid)
        Get
            ' Wraps the internal list read-only, so callers cannot change the filter without going
            ' through the setter.
            Return New ReadOnlyCollection(Of Guid)(_filterBusinesses)
        End Get
        Set(value As IEnumerable(Of Guid))
            ' The getter returns a new wrapper each time, so passing its result back in still
            ' counts as a change and is copied. Setting the filter only raises notification;
            ' queries use it on the next load.
            If Object.Equals(_filterBusinesses, value) Then Exit Property
            _filterBusinesses = If(value, {}).ToList()
            OnPropertyChanged()
        End Set
    End Property

    Public Property FilterDepartments As IEnumerable(Of Guid)
        Get
            Return New ReadOnlyCollection(Of Guid)(_filterDepartments)
        End Get
        Set(value As IEnumerable(Of Guid))
            If Object.Equals(_filterDepartments, value) Then Exit Property
            _filterDepartments = If(value, {}).ToList()
            OnPropertyChanged()
        End Set
    End Property

    Public Property MinimumPlanState As PlanStatus
        Get
            Return _minimumPlanState
        End Get
        Set(value As PlanStatus)
            If _minimumPlanState = value Then Exit Property
            _minimumPlanState = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property SelectedDay As Date
        Get
            Return _selectedDay
        End Get
        Set(value As Date)
            ' Compares dates only. Setting 09:00 and then 17:00 of the same day is ignored, so no
            ' reload happens.
            If _selectedDay = value.Date Then Exit Property
            ' Computed before _selectedDay is overwritten, comparing the week starts of the old
            ' and new day. Friday to the next Monday reloads plans; Monday to Wednesday of the
            ' same week keeps them.
            Dim hasWeekChanged = GetFirstDayOfWeek(_selectedDay) <> GetFirstDayOfWeek(value)
            _selectedDay = value.Date
            OnPropertyChanged()
            ' Writes the field rather than ReservationsDay. Its setter would start a separate
            ' reservation load, and LoadDataAfterDayChanged already reloads reservations for this
            ' day.
            _reservationsDay = value.Date
            OnPropertyChanged(NameOf(ReservationsDay))
            LoadDataAfterDayChanged(hasWeekChanged)
            ' A day change counts as user activity, so the screen returns to defaults after the
            ' threshold.
            _inactivityViewModel.StartInactivityTracking()
        End Set
    End Property

    ''' <summary>
    ''' Reselects every department. The handler is detached around each assignment, so toggling N
    ''' entries does not run N refilters; one pass over employees, plans and reservations follows
    ''' the loop.
    ''' </summary>
    Private Sub RestoreDisplayDepartments()
        If _departments Is Nothing Then Exit Sub
        For Each item In _departments
            RemoveHandler item.IsSelectedChanged, AddressOf Department_IsSelectedChanged
            item.IsSelected = True
            AddHandler item.IsSelectedChanged, AddressOf Department_IsSelectedChanged
        Next
        SetFilteredEmployees()
        SetFilteredPlans()
        SetFilteredReservations()
    End Sub

    ''' <summary>
    ''' Runs for each department toggle. It refilters employees and plans from the already loaded
    ''' data and restarts inactivity tracking.
    ''' </summary>
    Private Sub Department_IsSelectedChanged()
        SetFilteredEmployees()
        SetFilteredPlans()
        _inactivityViewModel.StartInactivityTracking()
    End Sub

    Public Property Employees As IEnumerable(Of Employee)
        Get
            Return _employees
        End Get
        Set(value As IEnumerable(Of Employee))
            If Object.Equals(_employees, value) Then Exit Property
            _employees = value
            OnPropertyChanged()
        End Set
    End Property

    Private Sub SetFilteredEmployees()
        ' Yields an empty list, not Nothing, while employees or departments are not loaded yet.
        If _allEmployees Is Nothing OrElse _departments Is Nothing Then
            Employees = {}
        Else
            ' Lazy query over the selection. It is evaluated again for each employee, so it
            ' reflects IsSelected at filtering time; with no department selected, the result is
            ' empty.
            Dim selectedDepartments = _departments.Where(Function(x) x.IsSelected).Select(Function(x) x.Value)
            Employees = _allEmployees.Where(Function(x) selectedDepartments.Contains(x.DepartmentUID)).ToList()
        End If
    End Sub

    Public Property Events As ReadOnlyCollection(Of [Event])
        Get
            Return _events
        End Get
        Set(value As ReadOnlyCollection(Of [Event]))
            If Object.Equals(_events, value) Then Exit Property
            _events = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property SelectedEvent As [Event]
        Get
            Return _selectedEvent
        End Get
        Set(value As [Event])
            If Object.Equals(_selectedEvent, value) Then Exit Property
            _selectedEvent = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(EventBusinessName))
            OnPropertyChanged(NameOf(EventEnd))
            OnPropertyChanged(NameOf(EventStart))
            OnPropertyChanged(NameOf(EventTitle))
            ' Agenda items depend on the event, so they are rebuilt on every selection change,
            ' including a change to Nothing.
            SetEventTops()
        End Set
    End Property

    Public ReadOnly Property EventBusinessName As String
        Get
            Return _selectedEvent?.BusinessName
        End Get
    End Property

    Public ReadOnly Property EventEnd As Date?
        Get
            Return _selectedEvent?.EventEnd
        End Get
    End Property

    Public ReadOnly Property EventStart As Date?
        Get
            Return _selectedEvent?.EventStart
        End Get
    End Property

    Public ReadOnly Property EventTitle As String
        Get
            Return _selectedEvent?.Name
        End Get
    End Property

    Public Property EventTops As ReadOnlyCollection(Of EventTop)
        Get
            Return _eventTops
        End Get
        Set(value As ReadOnlyCollection(Of EventTop))
            If Object.Equals(_eventTops, value) Then Exit Property
            _eventTops = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property SelectedEventTop As EventTop
        Get
            Return _selectedEventTop
        End Get
        Set(value As EventTop)
            If Object.Equals(_selectedEventTop, value) Then Exit Property
            _selectedEventTop = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(EventTopText))
        End Set
    End Property

    Public ReadOnly Property EventTopText As String
        Get
            Return _selectedEventTop?.Text
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty collection, never Nothing, when no event is selected or no agenda items are
    ''' loaded. It reads _allEventTops, so that field must be set before an event is selected; both
    ''' load methods set it before Events.
    ''' </summary>
    Private Sub SetEventTops()
        If _selectedEvent Is Nothing OrElse _allEventTops Is Nothing OrElse _allEventTops.Count = 0 Then
            EventTops = New ReadOnlyCollection(Of EventTop)(New List(Of EventTop))
        Else
            Dim selection = _allEventTops.Where(Function(x) x.EventUID = _selectedEvent.EventUID)
            ' Sorts by TopNumber, so items numbered 3, 1, 2 are shown as 1, 2, 3.
            Dim sorted = selection.OrderBy(Function(x) x.TopNumber).ToList()
            EventTops = New ReadOnlyCollection(Of EventTop)(sorted)
        End If
    End Sub

    Public Property InfoItems As IEnumerable(Of InfoItem)
        Get
            Return _infoItems
        End Get
        Set(value As IEnumerable(Of InfoItem))
            If Object.Equals(_infoItems, value) Then Exit Property
            _infoItems = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property SelectedInfoItem As InfoItem
        Get
            Return _selectedInfoItem
        End Get
        Set(value As InfoItem)
            If Object.Equals(_selectedInfoItem, value) Then Exit Property
            _selectedInfoItem = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property LoginCode As String
        Get
            Return _loginCode
        End Get
        Set(value As String)
            ' Ordinal comparison. Each change also refreshes CanPerformLogin, which depends on the
            ' code not being blank.
            If String.Equals(_loginCode, value) Then Exit Property
            _loginCode = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(CanPerformLogin))
        End Set
    End Property

    Public Property LoggedInEmployee As Employee
        Get
            Return _loggedInEmployee
        End Get
        Set(value As Employee)
            If Object.Equals(_loggedInEmployee, value) Then Exit Property
            _loggedInEmployee = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(LoggedInEmployeeName))
            ' CanSetTaskDoneState needs a logged-in employee, so login and logout change it.
            OnPropertyChanged(NameOf(CanSetTaskDoneState))
        End Set
    End Property

    Public ReadOnly Property LoggedInEmployeeName As String
        Get
            Return _loggedInEmployee?.Nickname
        End Get
    End Property

    Public Property PlanAbsences As IEnumerable(Of Absence)
        Get
            Return _planAbsences
        End Get
        Set(value As IEnumerable(Of Absence))
            If Object.Equals(_planAbsences, value) Then Exit Property
            _planAbsences = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Private staging property. Assigning it refilters at once, which updates Plans and its
    ''' notification; it raises none of its own.
    ''' </summary>
    Private Property AllPlans As IEnumerable(Of Plan)
        Get
            Return _allPlans
        End Get
        Set(value As IEnumerable(Of Plan))
            If Object.Equals(_allPlans, value) Then Exit Property
            _allPlans = value
            SetFilteredPlans()
        End Set
    End Property

    Public Property Plans As IEnumerable(Of Plan)
        Get
            Return _filteredPlans
        End Get
        Set(value As IEnumerable(Of Plan))
            If Object.Equals(_filteredPlans, value) Then Exit Property
            _filteredPlans = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property SelectedPlan As Plan
        Get
            Return _selectedPlan
        End Get
        Set(value As Plan)
            If Object.Equals(_selectedPlan, value) Then Exit Property
            _selectedPlan = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(PlanActivity))
            OnPropertyChanged(NameOf(PlanBusiness))
            OnPropertyChanged(NameOf(PlanDepartment))
            OnPropertyChanged(NameOf(PlanEmployeeEmail))
            OnPropertyChanged(NameOf(PlanEmployeeFoto))
            OnPropertyChanged(NameOf(PlanEmployeeName))
            OnPropertyChanged(NameOf(PlanEmployeeTelefone))
            OnPropertyChanged(NameOf(PlanEnd))
            OnPropertyChanged(NameOf(PlanStart))
            OnPropertyChanged(NameOf(PlanWorkplace))
        End Set
    End Property

    Public ReadOnly Property PlanActivity As String
        Get
            Return _selectedPlan?.ActivityName
        End Get
    End Property

    Public ReadOnly Property PlanBusiness As String
        Get
            Return _selectedPlan?.BusinessName
        End Get
    End Property

    Public ReadOnly Property PlanDepartment As String
        Get
            Return _selectedPlan?.DepartmentName
        End Get
    End Property

    Public ReadOnly Property PlanEmployeeEmail As String
        Get
            ' Email and telephone appear only when the selected plan's display flag is set.
            ' Otherwise they are an empty string, not Nothing, unlike the other plan details.
            Return If(_selectedPlan IsNot Nothing AndAlso _selectedPlan.DisplayEmploymentInStampWatch, _selectedPlan.Email, String.Empty)
        End Get
    End Property

    Public ReadOnly Property PlanEmployeeFoto As Byte()
        Get
            Return _selectedPlan?.EmployeeFoto
        End Get
    End Property

    Public ReadOnly Property PlanEmployeeName As String
        Get
            Return _selectedPlan?.EmployeeName
        End Get
    End Property

    Public ReadOnly Property PlanEmployeeTelefone As String
        Get
            Return If(_selectedPlan IsNot Nothing AndAlso _selectedPlan.DisplayEmploymentInStampWatch, _selectedPlan.Telefone, String.Empty)
        End Get
    End Property

    Public ReadOnly Property PlanEnd As Date?
        Get
            Return _selectedPlan?.PlanEnd
        End Get
    End Property

    Public ReadOnly Property PlanStart As Date?
        Get
            Return _selectedPlan?.PlanStart
        End Get
    End Property

    Public ReadOnly Property PlanWorkplace As String
        Get
            Return _selectedPlan?.WorkplaceName
        End Get
    End Property

    Private Sub SetFilteredPlans()
        ' Unlike employees and reservations, a missing department list lets all plans through
        ' unfiltered, and missing plans stay Nothing rather than empty.
        If _departments Is Nothing OrElse _allPlans Is Nothing Then
            Plans = _allPlans
        Else
            Dim selectedDepartments = _departments.Where(Function(x) x.IsSelected).Select(Function(x) x.Value)
            ' Matches on the employment's default department, not on the department of the plan
            ' entry.
            Plans = _allPlans.Where(Function(x) selectedDepartments.Contains(x.EmploymentDefaultDepartmentUID)).ToList()
        End If
    End Sub

    Public Property Presences As IEnumerable(Of PresenceListEntry)
        Get
            Return _presences
        End Get
        Set(value As IEnumerable(Of PresenceListEntry))
            If Object.Equals(_presences, value) Then Exit Property
            _presences = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property ReservationsDay As Date
        Get
            Return _reservationsDay
        End Get
        Set(value As Date)
            ' Only the date part counts. A new date reloads reservations alone, while everything
            ' else stays bound to SelectedDay.
            If _reservationsDay = value.Date Then Exit Property
            _reservationsDay = value.Date
            OnPropertyChanged()
            ' Async Sub, so the setter returns before the reservations arrive. Errors are handled
            ' inside LoadReservationsAsync.
            LoadReservationsAsync()
            _inactivityViewModel.StartInactivityTracking()
        End Set
    End Property

    Public Property Reservations As IEnumerable(Of ReservedResources)
        Get
            Return _reservations
        End Get
        Set(value As IEnumerable(Of ReservedResources))
            If Object.Equals(_reservations, value) Then Exit Property
            _reservations = value
            OnPropertyChanged()
            ' Selects the first reservation automatically. An empty list gives Nothing, which
            ' turns IsReservationSelected false.
            SelectedReservation = If(value Is Nothing, Nothing, value.FirstOrDefault())
        End Set
    End Property

    Public Property SelectedReservation As ReservedResources
        Get
            Return _selectedReservation
        End Get
        Set(value As ReservedResources)
            If object.Equals(_selectedReservation, value) Then Exit Property
            _selectedReservation = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(IsReservationSelected))
            OnPropertyChanged(NameOf(ReservationCustomerCompanyName))
            OnPropertyChanged(NameOf(ReservationCustomerName))
            OnPropertyChanged(NameOf(ReservationCustomerTelefone))
            OnPropertyChanged(NameOf(ReservationEnd))
            OnPropertyChanged(NameOf(ReservationNote))
            OnPropertyChanged(NameOf(ReservationResourceName))
            OnPropertyChanged(NameOf(ReservationStart))
        End Set
    End Property

    Public ReadOnly Property IsReservationSelected As Boolean
        Get
            Return _selectedReservation IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property ReservationCustomerCompanyName As String
        Get
            Return _selectedReservation?.CustomerCompanyName
        End Get
    End Property

    Public ReadOnly Property ReservationCustomerName As String
        Get
            Return _selectedReservation?.CustomerName
        End Get
    End Property

    Public ReadOnly Property ReservationCustomerTelefone As String
        Get
            Return _selectedReservation?.CustomerTelefone
        End Get
    End Property

    Public ReadOnly Property ReservationEnd As Date?
        Get
            Return _selectedReservation?.Until
        End Get
    End Property

    Public ReadOnly Property ReservationNote As String
        Get
            Return _selectedReservation?.ReservationNote
        End Get
    End Property

    Public ReadOnly Property ReservationResourceName As String
        Get
            Return _selectedReservation?.ResourceName
        End Get
    End Property

    Public ReadOnly Property ReservationStart As Date?
        Get
            Return _selectedReservation?.From
        End Get
    End Property

    ''' <summary>
    ''' Empty rather than Nothing while data or departments are missing.
    ''' </summary>
    Private Sub SetFilteredReservations()
        If _allReservations Is Nothing OrElse _departments Is Nothing Then
            Reservations = {}
        Else
            Dim selectedDepartments = _departments.Where(Function(x) x.IsSelected).Select(Function(x) x.Value)
            Reservations = _allReservations.Where(
                Function(x) (Not x.DepartmentUID.HasValue) OrElse selectedDepartments.Contains(x.DepartmentUID.Value)
                ).ToList()
        End If
    End Sub

    Public Property ShowDoneTasks As Boolean
        Get
            Return _showDoneTasks
        End Get
        Set(value As Boolean)
            If _showDoneTasks = value Then Exit Property
            _showDoneTasks = value
            OnPropertyChanged()
            ' The done flag is part of TasksQuery, so toggling it reloads tasks from the
            ' repository rather than filtering locally.
            LoadTasksAfterFilterChangedAsync()
        End Set
    End Property

    Private Property DefaultTaskDoneState As State
        Get
            Return _defaultTaskDoneState
        End Get
        Set(value As State)
            If Object.Equals(_defaultTaskDoneState, value) Then Exit Property
            _defaultTaskDoneState = value
            ' Private, since only LoadDataAsync sets it. It notifies only the dependent
            ' CanSetTaskDoneState.
            OnPropertyChanged(NameOf(CanSetTaskDoneState))
        End Set
    End Property

    Public Property Tasks As ObservableCollection(Of Task)
        Get
            Return _tasks
        End Get
        Set(value As ObservableCollection(Of Task))
            If Object.Equals(_tasks, value) Then Exit Property
            _tasks = value
            OnPropertyChanged()
            ' Selects the first task, or Nothing for an empty or missing list, which resets all
            ' task detail properties.
            SelectedTask = If(value Is Nothing, Nothing, value.FirstOrDefault())
        End Set
    End Property

    Public Property SelectedTask As Task
        Get
            Return _selectedTask
        End Get
        Set(value As Task)
            If Object.Equals(_selectedTask, value) Then Exit Property
            _selectedTask = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(CanPrintTask))
            OnPropertyChanged(NameOf(CanSetTaskDoneState))
            OnPropertyChanged(NameOf(IsTaskSelected))
            OnPropertyChanged(NameOf(TaskDeadline))
            OnPropertyChanged(NameOf(TaskDepartmentName))
            OnPropertyChanged(NameOf(TaskText))
            OnPropertyChanged(NameOf(TaskTitle))
        End Set
    End Property

    Public ReadOnly Property IsTaskSelected As Boolean
        Get
            Return _selectedTask IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property TaskDeadline As Date?
        Get
            Return _selectedTask?.Deadline
        End Get
    End Property

    Public ReadOnly Property TaskDepartmentName As String
        Get
            Return _selectedTask?.DepartmentName
        End Get
    End Property

    Public ReadOnly Property TaskText As String
        Get
            Return _selectedTask?.Text
        End Get
    End Property

    Public ReadOnly Property TaskTitle As String
        Get
            Return _selectedTask?.Title
        End Get
    End Property

    Public Property IsDataSourceAvailable As Boolean
        Get
            Return _isDataSourceAvailable
        End Get
        Private Set(value As Boolean)
            ' Private setter: only CheckDataSourceAvailablityAsync changes availability.
            If _isDataSourceAvailable = value Then Exit Property
            _isDataSourceAvailable = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property LastDataSourceCheck As Date
        Get
            Return _dataSourceChecked
        End Get
        Set(value As Date)
            If _dataSourceChecked = value Then Exit Property
            _dataSourceChecked = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Returns true if a virtual keyboard text command is set
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property CanGetVirtualKeyboardTextForLogin As Boolean
        Get
            Return _getVirtualKeyboardTextCommand IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CanPerformLogin As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(_loginCode)
        End Get
    End Property

    Public ReadOnly Property CanPrintTask As Boolean
        Get
            ' Printing needs both a selected task and a print command given to the constructor.
            Return _selectedTask IsNot Nothing AndAlso _printTaskCommand IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' All four conditions must hold: a task is selected, it is neither cancelled nor done, a done
    ''' state was loaded, and an employee is logged in.
    ''' </summary>
    Public ReadOnly Property CanSetTaskDoneState As Boolean
        Get
            Return _selectedTask IsNot Nothing AndAlso
                _selectedTask.StateInternal <> AufgabenStatusInternals.Cancelled AndAlso _selectedTask.StateInternal <> AufgabenStatusInternals.Done AndAlso
                _defaultTaskDoneState IsNot Nothing AndAlso _loggedInEmployee IsNot Nothing
        End Get
    End Property

#End Region

#Region "Command Functionality"

    Public Sub GetVirtalKeyboardTextForLogin()
        If _getVirtualKeyboardTextCommand Is Nothing Then Exit Sub
        ' Passes the current code as the starting text and replaces LoginCode with whatever the
        ' keyboard command returns.
        LoginCode = _getVirtualKeyboardTextCommand.GetText(_loginCode)
    End Sub

    ''' <summary>
    ''' Runs on the inactivity event as well as on demand. The order matters: log out, reselect all
    ''' departments, move back to today (the SelectedDay setter reloads day data), align the
    ''' reservation day, and stop tracking last. The SelectedDay setter restarts tracking, so
    ''' stopping earlier would be undone.
    ''' </summary>
    Public Sub RestoreDefaults()
        LoggedInEmployee = Nothing
        RestoreDisplayDepartments()
        If _selectedDay <> Date.Now.Date Then SelectedDay = Date.Now.Date
        ' Covers the case where the day was already today but the reservation day had been moved,
        ' so only reservations reload.
        If ReservationsDay <> _selectedDay Then ReservationsDay = _selectedDay
        _inactivityViewModel.StopInactivityTracking()
    End Sub

    Public Sub ShowInfoItem()
        ' Returns silently when nothing is selected or no document command was given. Failures
        ' while showing go to the exception handler instead of propagating.
        If _selectedInfoItem Is Nothing OrElse _showInfoItemDocumentCommand Is Nothing Then Exit Sub
        Try
            _showInfoItemDocumentCommand.ShowDocument(_selectedInfoItem)
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Anzeigen des Dokuments", ex, "ShowInfoItem")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the command and the selected task without checks, so callers must test CanPrintTask
    ''' first.
    ''' </summary>
    Public Sub PrintSelectedTask()
        _printTaskCommand.Print(_selectedTask.TaskUID)
    End Sub

#End Region

#Region "Data Retrieval"

    Public Property LastInfoboardRefresh As Date
        Get
            Return _lastInfoboardRefresh
        End Get
        Private Set(value As Date)
            If _lastInfoboardRefresh = value Then Exit Property
            _lastInfoboardRefresh = value
            OnPropertyChanged()
        End Set
    End Property

    Private Function GetDefaultTaskDoneState() As State
        ' Of the task states whose internal value is Done, takes the one flagged as default first,
        ' then the lowest SortId, then by name. With a default state of SortId 5 and another of
        ' SortId 1, the default wins. Returns Nothing if no Done state exists.
        Return _repository.States.GetStates(StatuswerteTypen.Task, False).Where(Function(x) x.InternalValue = AufgabenStatusInternals.Done).OrderBy(Function(x) If(x.IsSetAsDefault, 0, 1)).ThenBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).FirstOrDefault()
    End Function

    Private Function GetDepartments() As List(Of FilterData(Of Guid))
        ' Builds one filter entry per department for the configured department filter, each
        ' starting as selected, so a fresh load shows everything.
        Return _repository.Departments.GetDepartments(_filterDepartments, False, False).Select(Function(x) New FilterData(Of Guid) With {.Color = x.Color, .IsSelected = True, .Name = x.Name, .Value = x.DepartmentUID}).ToList()
    End Function

    Private Function GetEmployees() As IEnumerable(Of Employee)
        ' Employees are queried for the selected day and sorted by nickname.
        Dim query = New EmployeesQuery(_filterBusinesses, _filterDepartments, _selectedDay)
        Return _repository.Employees.GetItems(query).OrderBy(Function(x) x.Nickname).ToList()
    End Function

    ''' <summary>
    ''' Runs two queries: events of the selected day, then agenda items limited to those events'
    ''' UIDs. Both are returned as a pair, so the caller can store the items before publishing the
    ''' events.
    ''' </summary>
    Private Function GetEvents() As Tuple(Of ReadOnlyCollection(Of [Event]), List(Of EventTop))
        Dim query As New EventsQuery(_filterBusinesses, _selectedDay)
        Dim eventList As New ReadOnlyCollection(Of [Event])(_repository.Events.GetItems(query).ToList())
        Dim eventTopQuery As New EventTopsQuery(eventList.Select(Function(x) x.EventUID))
        Dim eventTopList = _repository.EventTops.GetItems(eventTopQuery).ToList()
        Return New Tuple(Of ReadOnlyCollection(Of [Event]), List(Of EventTop))(eventList, eventTopList)
    End Function

    Private Function GetEventTops(eventIds As IEnumerable(Of Guid)) As List(Of EventTop)
        Dim query As New EventTopsQuery(eventIds)
        Return _repository.EventTops.GetItems(query).ToList()
    End Function

    Private Function GetInfoItems() As IEnumerable(Of InfoItem)
        ' Sorted by group first, then by position within the group.
        Return _repository.InfoItems.GetInfoItems(_filterBusinesses, _filterDepartments, _selectedDay) _
            .OrderBy(Function(x) x.GroupSortId).ThenBy(Function(x) x.SortId).ToList()
    End Function

    ''' <summary>
    ''' Covers a whole week: the week start from GetFirstDayOfWeek plus six days, seven days
    ''' inclusive. Absences are fetched only for employments that appear in the loaded plans, over
    ''' the same range.
    ''' </summary>
    Private Function GetPlans() As Tuple(Of IEnumerable(Of Plan), IEnumerable(Of Absence))
        Dim firstDay = GetFirstDayOfWeek(_selectedDay)
        Dim lastDay = firstDay.AddDays(6)
        Dim query = New PlansQuery(_filterBusinesses, _filterDepartments, firstDay, lastDay, _minimumPlanState)
        ' Sorted by department order, then department name, then employee name, which keeps each
        ' department's rows together.
        Dim planList = _repository.Plans.GetItems(query) _
            .OrderBy(Function(x) x.DepartmentSortId) _
            .ThenBy(Function(x) x.DepartmentName) _
            .ThenBy(Function(x) x.EmployeeName).ToList()
        Dim absenceQuery = New AbsencesQuery(planList.Select(Function(x) x.EmploymentUID), firstDay, lastDay)
        Dim absences = _repository.Absences.GetItems(absenceQuery)
        Return New Tuple(Of IEnumerable(Of Plan), IEnumerable(Of Absence))(planList, absences)
    End Function

    ''' <summary>
    ''' Presences do not depend on the selected day, only on the business and department filters.
    ''' </summary>
    Private Function GetPresences() As IEnumerable(Of PresenceListEntry)
        Return _repository.Presences.GetPresences(_filterBusinesses, _filterDepartments, False).OrderBy(Function(x) x.Nickname).ToList()
    End Function

    Private Function GetReservations() As IEnumerable(Of ReservedResources)
        ' Uses _reservationsDay, not _selectedDay, so reservations can show another date than the
        ' rest of the board.
        Dim query As New ReservationsQuery(_filterBusinesses, _filterDepartments, _reservationsDay)
        Return _repository.Reservations.GetItems(query).Select(Function(x) x).ToList()
    End Function

    ''' <summary>
    ''' Wrapped in an ObservableCollection, so SetTaskStateAsDoneAsync can remove a finished task in
    ''' place and bound lists see the removal.
    ''' </summary>
    Private Function GetTasks() As ObservableCollection(Of Task)
        Dim query As New TasksQuery(_filterBusinesses, _filterDepartments, _selectedDay, _showDoneTasks)
        Return New ObservableCollection(Of Task)(_repository.Tasks.GetItems(query).Select(Function(x) x).ToList())
    End Function

    ''' <summary>
    ''' Loads departments, employees, events, info items, plans, presences, reservations and tasks.
    ''' </summary>
    Private Async Sub LoadDataAfterFilterChanged()
        ' LoadDataAsync catches its own exceptions, so nothing escapes this Async Sub.
        Await LoadDataAsync()
    End Sub

    ''' <summary>
    ''' Loads employees, events, info items, reservations, tasks and plans if hasWeekChanged is set to true.
    ''' </summary>
    Private Async Sub LoadDataAfterDayChanged(hasWeekChanged As Boolean)
        ' All queries run in one background task and the results are assigned only after it
        ' finishes. If any query throws, none of the assignments run and the previous data stays
        ' displayed.
        Try
            IsBusy = True
            Dim taskLoad = Await System.Threading.Tasks.Task.Factory.StartNew(
                Function() New With {.Employees = GetEmployees(),
                                     .Events = GetEvents(),
                                     .InfoItems = GetInfoItems(),
                                     .Plans = If(hasWeekChanged, GetPlans(), Nothing),
                                     .Reservations = GetReservations(),
                                     .Tasks = GetTasks()})
            _allEmployees = taskLoad.Employees
            SetFilteredEmployees()
            ' Agenda items are stored before Events is published, so a selection change caused by
            ' the new list finds the current items.
            _allEventTops = taskLoad.Events.Item2
            Events = taskLoad.Events.Item1
            InfoItems = taskLoad.InfoItems
            _allReservations = taskLoad.Reservations
            SetFilteredReservations()
            Tasks = taskLoad.Tasks
            If hasWeekChanged Then
                ' Absences are set before AllPlans, so they are in place when Plans updates
                ' through the filter.
                PlanAbsences = taskLoad.Plans.Item2
                AllPlans = taskLoad.Plans.Item1
            End If
        Catch ex As Exception
            _exceptionHandler?.HandleException(_locationService?.ErrorLoadingData, ex, "LoadDataAfterDayChanged")
        Finally
            IsBusy = False
        End Try
    End Sub

    Private Async Sub LoadReservationsAsync()
        Try
            IsBusy = True
            ' Reloads reservations for the current ReservationsDay and then applies the department
            ' filter. Other lists are untouched.
            _allReservations = Await System.Threading.Tasks.Task.Factory.StartNew(Function() GetReservations())
            SetFilteredReservations()
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Laden der Reservierungen", ex, "LoadReservationsAsync")
        Finally
            IsBusy = False
        End Try
    End Sub

    Private Async Sub LoadTasksAfterFilterChangedAsync()
        Try
            IsBusy = True
            ' Setting Tasks also selects the first task of the new list.
            Tasks = Await System.Threading.Tasks.Task.Factory.StartNew(Function() GetTasks())
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Laden der Aufgaben", ex, "LoadTasksAfterFilterChangedAsync")
        Finally
            IsBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Any exception, including one from the availability call itself, counts as unavailable. The
    ''' check time is stamped in Finally, on success or failure. IsBusy is not touched, so it can
    ''' run beside a load.
    ''' </summary>
    Public Async Function CheckDataSourceAvailablityAsync() As System.Threading.Tasks.Task
        Try
            IsDataSourceAvailable = Await System.Threading.Tasks.Task.Factory.StartNew(Function() _repository.IsDataSourceAvailable())
        Catch
            IsDataSourceAvailable = False
        Finally
            LastDataSourceCheck = Date.Now
        End Try
    End Function

    ''' <summary>
    ''' Does nothing while the code is blank. The repository search may return several candidates,
    ''' so only an exact, case-sensitive invariant-culture match is accepted. The employee is first
    ''' looked up in the filtered Employees list to save a query, then loaded from the repository.
    ''' An unmatched code leaves the current login unchanged.
    ''' </summary>
    Public Async Function PerformLogin() As System.Threading.Tasks.Task
        If Not CanPerformLogin Then Exit Function
        Try
            IsBusy = True
            Dim loginCodeQuery = New SearchLoginCodeQuery(_loginCode)
            Dim loginCodes = Await System.Threading.Tasks.Task.Factory.StartNew(Function() _repository.LoginCodes.GetItems(loginCodeQuery))
            Dim selectedLoginCode = loginCodes.Where(Function(x) String.Equals(x.Code, _loginCode, StringComparison.InvariantCulture)).FirstOrDefault()
            If selectedLoginCode IsNot Nothing Then
                Dim loginEmployee = _employees?.FirstOrDefault(Function(x) x.EmploymentUID = selectedLoginCode.EmploymentUID)
                If loginEmployee Is Nothing Then
                    loginEmployee = Await System.Threading.Tasks.Task.Factory.StartNew(Function() _repository.Employees.GetItem(selectedLoginCode.EmploymentUID))
                End If
                LoggedInEmployee = loginEmployee
            End If
            ' Tracking starts even when no code matched, so the session is still reset later.
            _inactivityViewModel.StartInactivityTracking()
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Einloggen", ex, "PerformLogin")
        Finally
            ' The code is cleared in Finally, so it never stays in the field after a success or a
            ' failure.
            LoginCode = String.Empty
            IsBusy = False
        End Try
    End Function

    ''' <summary>
    ''' The task and its old state are captured first, so the rollback targets the right task even
    ''' if the selection changes during the await. State change and history entry are saved together
    ''' in one SaveChanges on a background task.
    ''' </summary>
    Public Async Function SetTaskStateAsDoneAsync() As System.Threading.Tasks.Task
        If Not CanSetTaskDoneState Then Exit Function
        Dim changedTask = _selectedTask
        Dim oldStateUID = changedTask.StateUID
        Try
            IsBusy = True
            changedTask.StateUID = _defaultTaskDoneState.StateUID
            _repository.Tasks.MarkAsChanged(changedTask)
            Dim historyEntry = New TaskHistoryEntry() With {
                .Action = TaskHistorieAktionen.Erledigt,
                .EmploymentName = _loggedInEmployee.Nickname,
                .EmploymentUID = _loggedInEmployee.EmploymentUID,
                .HistoryEntryUID = Guid.NewGuid,
                .ProgramId = _programId,
                .TaskUID = _selectedTask.TaskUID,
                .Time = Date.Now
            }
            _repository.TaskHistories.Add(historyEntry)
            Await System.Threading.Tasks.Task.Factory.StartNew(Sub() _repository.SaveChanges())
            ' Display fields are updated only after the save succeeded, so a failed save never
            ' shows the task as done.
            changedTask.StateIcon = _defaultTaskDoneState.Icon
            changedTask.StateInternal = CType(_defaultTaskDoneState.InternalValue, AufgabenStatusInternals)
            changedTask.StateName = _defaultTaskDoneState.Name
            ' When done tasks are hidden, the finished task leaves the list, and the selection is
            ' cleared if it still points at that task.
            If Not _showDoneTasks Then
                _tasks.Remove(changedTask)
                If Object.Equals(_selectedTask, changedTask) Then SelectedTask = Nothing
            End If
        Catch ex As Exception
            ' Restores the state UID and discards pending task and history changes, so a later
            ' SaveChanges does not resend this attempt.
            changedTask.StateUID = oldStateUID
            _repository.Tasks.ClearChanges()
            _repository.TaskHistories.ClearChanges()
            _exceptionHandler?.HandleException(_locationService?.ErrorSavingTaskState, ex, "SetTaskStateAsDoneAsync")
        Finally
            IsBusy = False
        End Try
    End Function

#End Region

#Region "Bulk Data Retrieval"

    ''' <summary>
    ''' Loads departments, employees, events, info items, plans, presences, reservations, tasks and the default task done state.
    ''' </summary>
    Public Async Function LoadDataAsync() As System.Threading.Tasks.Task
        ' Full refresh, including the department list and the default done state, which no other
        ' load method fetches. Every query runs in one background task; on any failure nothing is
        ' assigned and LastInfoboardRefresh keeps its old value.
        Try
            IsBusy = True
            Dim taskLoad = Await System.Threading.Tasks.Task.Factory.StartNew(
                Function()
                    Dim eventData = GetEvents()
                    Return New With {.Departments = GetDepartments(),
                                     .Employees = GetEmployees(),
                                     .Events = eventData,
                                     .InfoItems = GetInfoItems(),
                                     .Plans = GetPlans(),
                                     .Presences = GetPresences(),
                                     .Reservations = GetReservations(),
                                     .Tasks = GetTasks(),
                                     .DefaultTaskDoneState = GetDefaultTaskDoneState()}
                End Function)
            ' Comes first because the filter calls below read it. New entries start selected and
            ' are rehooked, so any department unchecked earlier is selected again after a full
            ' reload.
            Departments = taskLoad.Departments
            _allEmployees = taskLoad.Employees
            SetFilteredEmployees()

            _allReservations = taskLoad.Reservations
            SetFilteredReservations()
            ' Agenda items are stored before Events is assigned further down, matching what
            ' SetEventTops needs.
            _allEventTops = taskLoad.Events.Item2
            InfoItems = taskLoad.InfoItems
            PlanAbsences = taskLoad.Plans.Item2
            ' Assigning AllPlans refilters at once, which uses the departments set above.
            AllPlans = taskLoad.Plans.Item1
            Presences = taskLoad.Presences
            Events = taskLoad.Events.Item1

            Tasks = taskLoad.Tasks
            ' Only here does the done state load, which lets CanSetTaskDoneState become true.
            DefaultTaskDoneState = taskLoad.DefaultTaskDoneState
            ' Stamped only after every assignment has succeeded.
            LastInfoboardRefresh = Date.Now
        Catch ex As Exception
            _exceptionHandler?.HandleException(_locationService?.ErrorLoadingInfoboard, ex, "LoadDataAsync")
        Finally
            IsBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Reloads only the presence list; the rest of the board stays as loaded. Errors go to the
    ''' exception handler and never propagate.
    ''' </summary>
    Public Async Function LoadPresencesAsync() As System.Threading.Tasks.Task
        Try
            IsBusy = True
            Presences = Await System.Threading.Tasks.Task.Factory.StartNew(Function() GetPresences())
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Laden der Anwesenheitsliste", ex, "LoadPresencesAsync")
        Finally
            IsBusy = False
        End Try
    End Function

#End Region

End Class
End Namespace
