' Drives a day-based check-in screen: it loads the events for FilterDay, and whenever the set of
' selected events changes it reloads their worktimes and then their plans from the repository. The
' user stamps a new worktime from the selected plan, or stamps the end of the selected worktime,
' using either the current time or a manual time. The selected worktime can be printed when a
' print command was supplied. Changing FilterDay runs through LoadEvents, the Events setter and
' TryLoadEventDataAsync. Each loader runs its query on a worker task, counts itself in
' BusyOperations and uses a version counter so that only its latest result is applied.
Imports DevExpressHelpers
Imports Models.Common.Collections
Imports Models.Events
Imports Models.Events.Search
Imports Models.Plans
Imports Models.Reports
Imports ViewModels.Reports
Imports ViewModels.Services
Imports Models.WorktimesStamping
Imports System.Threading.Tasks

Namespace EventManagement.CheckIn
Public Class EventCheckInViewModel : Inherits AutoSaveViewModelBase

    Private _repository As IEventsUnitOfWork
    ''' <summary>
    ''' The repository is required, while printCommand and services are optional. _printCommand is
    ''' only assigned here, so passing Nothing keeps CanPrint False for the object's whole lifetime.
    ''' </summary>
    Sub New(repository As IEventsUnitOfWork, Optional printCommand As IPrintReportCommand = Nothing, Optional services As IServicesFactory = Nothing)
        _repository = ArgumentNull(repository)
        SetServices(services)
        Me._printCommand = printCommand
    End Sub

#Region "Denni prehled"

    Private _filterDay As Date = Date.Today
    Public Property FilterDay As Date
        Get
            Return _filterDay
        End Get
        Set(value As Date)
            If Not Equals(_filterDay, value) Then
                _filterDay = value
                OnPropertyChanged(NameOf(FilterDay))
                ' The new events collection goes through the Events setter, which in turn reloads
                ' worktimes and plans for the new day.
                TryLoadEventsAsync()
            End If
        End Set
    End Property

#End Region

#Region "udalosti"

    Private _events As New ObservableCollection(Of CheckableEvent)
    Public Property Events As ObservableCollection(Of CheckableEvent)
        Get
            Return _events
        End Get
        Set(value As ObservableCollection(Of CheckableEvent))
            If Not Equals(_events, value) Then
                ' Handlers are detached from the old items before the swap, so items of a
                ' discarded collection no longer trigger reloads. Only items present at the moment
                ' of assignment get a handler.
                RemoveSelectedEventsHandlers()
                _events = value
                AddSelectedEventsHandlers()
                OnPropertyChanged(NameOf(Events))
                ' Replacing the list changes which events are selected, so dependent worktimes and
                ' plans are reloaded.
                TryLoadEventDataAsync()
            End If
        End Set
    End Property

    Private Sub AddSelectedEventsHandlers()
        If _events IsNot Nothing Then
            For Each [event] As CheckableEvent In _events
                AddHandler [event].IsSelectedChanged, AddressOf HandleSelectedEventsChanged
            Next
        End If
    End Sub

    Private Sub RemoveSelectedEventsHandlers()
        If _events IsNot Nothing Then
            For Each [event] As CheckableEvent In _events
                RemoveHandler [event].IsSelectedChanged, AddressOf HandleSelectedEventsChanged
            Next
        End If
    End Sub

    Private Function GetSelectedEventIds() As IEnumerable(Of Guid)
        ' The query is lazy, so it reads IsSelected when the repository enumerates it, not when
        ' this is called. No selected events gives an empty sequence.
        Return _events.Where(Function(s) s.IsSelected).Select(Function(s) s.EventUID)
    End Function

    ''' <summary>
    ''' Toggling any single item reloads worktimes and plans for the whole current selection.
    ''' </summary>
    Private Sub HandleSelectedEventsChanged(sender As Object, e As EventArgs)
        TryLoadEventDataAsync()
    End Sub

#End Region

#Region "plany"

    Private _plans As New ObservableCollection(Of Plan)
    Public Property Plans As ObservableCollection(Of Plan)
        Get
            Return _plans
        End Get
        Set(value As ObservableCollection(Of Plan))
            If Not Equals(_plans, value) Then
                _plans = value
                OnPropertyChanged(NameOf(Plans))
                ' A new list selects its first plan, or Nothing when it is empty. The SelectedPlan
                ' setter then updates IsPlanSelected and CanStampWorktimeFromPlan.
                SelectedPlan = If(value IsNot Nothing, value.FirstOrDefault, Nothing)
            End If
        End Set
    End Property

    Public Event SelectedPlanChanged(sender As Object, plan As Plan)
    Private Sub OnSelectedPlanChanged(plan As Plan)
        RaiseEvent SelectedPlanChanged(Me, plan)
    End Sub

    Private _selectedPlan As Plan
    Public Property SelectedPlan As Plan
        Get
            Return _selectedPlan
        End Get
        Set(value As Plan)
            If Not Equals(_selectedPlan, value) Then
                _selectedPlan = value
                OnPropertyChanged(NameOf(SelectedPlan))
                ' IsPlanSelected and CanStampWorktimeFromPlan are derived from _selectedPlan and
                ' have no setters, so their change notifications are raised here.
                OnPropertyChanged(NameOf(IsPlanSelected))
                OnPropertyChanged(NameOf(Me.CanStampWorktimeFromPlan))
                OnSelectedPlanChanged(value)
            End If
        End Set
    End Property

    Public ReadOnly Property IsPlanSelected As Boolean
        Get
            Return _selectedPlan IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Runs on the worker task started by LoadPlans. It reads _worktimes through
    ''' GetWorktimePlanIds, so worktimes must be loaded first for the plan ids of existing worktimes
    ''' to reach the repository.
    ''' </summary>
    Private Function GetPlans() As ObservableCollection(Of Plan)
        Dim eventsIds = GetSelectedEventIds()
        Dim worktimesPlansIds = GetWorktimePlanIds
        Dim coll = _repository.Plans.GetEventPlans(eventsIds, _filterDay, worktimesPlansIds)
        Return New ObservableCollection(Of Plan)(coll)
    End Function

#End Region

#Region "vykazane prace"

    Private _worktimes As New ObservableCollection(Of Worktime)

    Public Property Worktimes As ObservableCollection(Of Worktime)
        Get
            Return _worktimes
        End Get
        Set(value As ObservableCollection(Of Worktime))
            If Not Equals(_worktimes, value) Then
                _worktimes = value
                OnPropertyChanged(NameOf(Worktimes))
                SelectedWorktime = If(value IsNot Nothing, value.FirstOrDefault, Nothing)
            End If
        End Set
    End Property

    Private Function GetWorktimePlanIds() As IEnumerable(Of Guid)
        ' Worktimes without a PlanId are skipped. For example, worktimes with plan ids A, none and
        ' B yield A and B.
        Return _worktimes.Where(Function(s) s.PlanId.HasValue).Select(Function(s) s.PlanId.Value)
    End Function

    Public Event SelectedWorktimeChanged(sender As Object, worktime As Worktime)
    Private Sub OnSelectedWorktimeChanged(worktime As Worktime)
        RaiseEvent SelectedWorktimeChanged(Me, worktime)
    End Sub

    Private _selectedWorktime As Worktime
    Public Property SelectedWorktime As Worktime
        Get
            Return _selectedWorktime
        End Get
        Set(value As Worktime)
            If Not Equals(_selectedWorktime, value) Then
                _selectedWorktime = value
                OnPropertyChanged(NameOf(SelectedWorktime))
                ' The stop, print and selection flags all derive from _selectedWorktime, so each
                ' is notified here.
                OnPropertyChanged(NameOf(IsWorktimeSelected))
                OnPropertyChanged(NameOf(CanStampWorktimeStop))
                OnPropertyChanged(NameOf(CanPrint))
                OnSelectedWorktimeChanged(value)
            End If
        End Set
    End Property

    Public ReadOnly Property IsWorktimeSelected As Boolean
        Get
            Return _selectedWorktime IsNot Nothing
        End Get
    End Property

    Private Function GetEvents() As ObservableCollection(Of CheckableEvent)
        Dim params = New EventSearchParameters With {
            .Day = _filterDay
        }
        ' The same day is passed as both range bounds, so the query is limited to FilterDay.
        Dim checkableEvents = _repository.Events.GetEvents(_filterDay, _filterDay, True).Select(Function(ev) CheckableEvent.Create(ev))
        Return New ObservableCollection(Of CheckableEvent)(checkableEvents)
    End Function

    Private Function GetWorktimes() As ObservableCollection(Of Worktime)
        Dim eventsIds = GetSelectedEventIds()
        ' Called on the worker task from LoadWorktimes, so the lazy selection query is evaluated
        ' there.
        Dim coll = _repository.WorktimesStamping.GetEventsWorktimes(eventsIds, _filterDay)
        Return New ObservableCollection(Of Worktime)(coll)
    End Function

#End Region

#Region "prace od planu"

    Private _useManualTimeForStampingWorktime As Boolean
    Public Property UseManualTimeForStampingWorktime As Boolean
        Get
            Return _useManualTimeForStampingWorktime
        End Get
        Set(value As Boolean)
            If _useManualTimeForStampingWorktime <> value Then
                _useManualTimeForStampingWorktime = value
                OnPropertyChanged(NameOf(UseManualTimeForStampingWorktime))
            End If
        End Set
    End Property

    Private _manualStamingTime As Date = Date.Now
    Public Property ManualStampingTime As Date
        Get
            Return _manualStamingTime
        End Get
        Set(value As Date)
            If Not Equals(_manualStamingTime, value) Then
                ' The stored value is rebuilt by AddTimeToDate from today's date and the given
                ' value, so it can differ from the value just assigned.
                _manualStamingTime = AddTimeToDate(Date.Today, value)
                OnPropertyChanged(NameOf(ManualStampingTime))
            End If
        End Set
    End Property

    Public ReadOnly Property CanStampWorktimeFromPlan As Boolean
        Get
            Return IsPlanSelected
        End Get
    End Property

    Public Event RefreshWorktimes(sender As Object, e As EventArgs)
    Private Sub OnRefreshWorktimes()
        RaiseEvent RefreshWorktimes(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Does nothing when no plan is selected. Otherwise it stamps on a worker task and updates the
    ''' lists locally instead of reloading them.
    ''' </summary>
    Public Async Function StampWorktimeFromPlanAsync() As Task
        If CanStampWorktimeFromPlan Then
            Try
                BusyOperations += 1
                Dim newWorktime = Await Task.Factory.StartNew(Function()
                                                                  ' The stamp time is AddTimeToDate applied to
                                                                  ' _filterDay and to either the manual time or
                                                                  ' Date.Now. The manual time is used only while
                                                                  ' UseManualTimeForStampingWorktime is True.
                                                                  Return _repository.WorktimesStamping.StampNewTime(Me._selectedPlan, AddTimeToDate(_filterDay, If(_useManualTimeForStampingWorktime, _manualStamingTime, Date.Now)))
                                                              End Function)
                ' When the repository returns Nothing, the lists and the selection stay unchanged.
                ' Otherwise the plan moves into the worktimes, and selecting the next plan and the
                ' new worktime refreshes the stamp and print flags.
                If newWorktime IsNot Nothing Then
                    _plans.Remove(_selectedPlan)
                    _worktimes.Add(newWorktime)
                    SelectedPlan = _plans.FirstOrDefault
                    SelectedWorktime = newWorktime
                End If
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorStampingWorktime)
            Finally
                ' Decremented in Finally so BusyOperations stays balanced even when stamping
                ' throws.
                BusyOperations -= 1
            End Try
        End If
    End Function

    Private _worktimesLoadVersion As Integer

    Private Async Function LoadWorktimes() As Task
        Try
            BusyOperations += 1
            ' Incrementing before the Await marks this call as the newest load. A load started
            ' later bumps the counter again, which makes this call's result stale.
            _worktimesLoadVersion += 1
            Dim version = _worktimesLoadVersion
            Dim coll = Await Task.Factory.StartNew(Function()
                                                       Return GetWorktimes()
                                                   End Function)
            ' After the Await, execution resumes on the captured context, so the collection is
            ' replaced on the thread that started the load.
            ' Only the most recently started load may replace the collection.
            If version = _worktimesLoadVersion Then Worktimes = coll
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingWorktimes)
        Finally
            BusyOperations -= 1
        End Try
    End Function

#End Region

#Region "stop prace"

    Public ReadOnly Property CanStampWorktimeStop As Boolean
        Get
            Return Me.IsWorktimeSelected
        End Get
    End Property

    Private _useManualTimeForStampingStop As Boolean
    Public Property UseManualTimeForStampingStop As Boolean
        Get
            Return _useManualTimeForStampingStop
        End Get
        Set(value As Boolean)
            If _useManualTimeForStampingStop <> value Then
                _useManualTimeForStampingStop = value
                OnPropertyChanged(NameOf(UseManualTimeForStampingStop))
            End If
        End Set
    End Property

    Private _manualStamingStopTime As Date = Date.Now
    Public Property ManualStampingStopTime As Date
        Get
            Return _manualStamingStopTime
        End Get
        Set(value As Date)
            If Not Equals(_manualStamingStopTime, value) Then
                _manualStamingStopTime = AddTimeToDate(Date.Today, value)
                OnPropertyChanged(NameOf(ManualStampingStopTime))
            End If
        End Set
    End Property

    Public Async Function StampWorktimeStopAsync() As Task
        If CanStampWorktimeStop Then
            ' The time is computed on the calling thread before the task starts, while
            ' _selectedWorktime is read only when the task runs.
            Dim stampingTime = AddTimeToDate(_filterDay, If(_useManualTimeForStampingStop, _manualStamingStopTime, Date.Now))
            Await Task.Factory.StartNew(Sub()
                                            _repository.WorktimesStamping.StampEndTime(Me._selectedWorktime, stampingTime)
                                        End Sub)
            ' The local lists are left as they are, and the change is signalled to
            ' RefreshWorktimes subscribers.
            OnRefreshWorktimes()
        End If
    End Function

#End Region

#Region "tisk"

    Private _printCommand As IPrintReportCommand

    Public ReadOnly Property CanPrint As Boolean
        Get
            ' Both a supplied print command and a selected worktime are required.
            Return _printCommand IsNot Nothing AndAlso IsWorktimeSelected
        End Get
    End Property

    Public Sub PrintWorktime()
        If CanPrint Then
            ' The selected worktime's TimeUID builds the check-in report preset.
            _printCommand.PrintReport(ReportFilterPreset.CreateEventCheckInPreset(_selectedWorktime.TimeUID), True)
        End If
    End Sub

#End Region

#Region "Loading"

    ''' <summary>
    ''' Plans load after worktimes because GetPlans reads the loaded worktimes. LoadEvents also
    ''' replaces Events, whose setter starts its own worktime and plan loads. The version counters
    ''' keep only the results of whichever loads started last.
    ''' </summary>
    Public Async Function InitializeAsync() As Task
        Await LoadEvents()
        Await LoadWorktimes()
        Await LoadPlans()
    End Function

    ''' <summary>
    ''' Declared Async Sub so property setters can start a load without awaiting it. The loader
    ''' catches its own exceptions through HandleException.
    ''' </summary>
    Private Async Sub TryLoadEventsAsync()
        Await LoadEvents()
    End Sub

    ''' <summary>
    ''' The two loads are awaited in sequence, so plans see the freshly loaded worktimes.
    ''' </summary>
    Private Async Sub TryLoadEventDataAsync()
        Await LoadWorktimes()
        Await LoadPlans()
    End Sub

    Private _eventsLoadVersion As Integer

    Private Async Function LoadEvents() As Task
        Try
            BusyOperations += 1
            ' The same versioning scheme as LoadWorktimes is used, with a counter of its own.
            _eventsLoadVersion += 1
            Dim version = _eventsLoadVersion
            Dim coll = Await Task.Factory.StartNew(Function()
                                                       Return GetEvents()
                                                   End Function)
            ' Only the most recently started load may replace the collection.
            If version = _eventsLoadVersion Then Me.Events = coll
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingEvents)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Private _plansLoadVersion As Integer

    Private Async Function LoadPlans() As Task
        Try
            BusyOperations += 1
            ' A plan load started while another is still running makes the earlier one's result
            ' stale.
            _plansLoadVersion += 1
            Dim version = _plansLoadVersion
            Dim coll = Await Task.Factory.StartNew(Function()
                                                       Return GetPlans()
                                                   End Function)
            ' Only the most recently started load may replace the collection.
            If version = _plansLoadVersion Then Plans = coll
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingPlans)
        Finally
            BusyOperations -= 1
        End Try
    End Function

#End Region

End Class
End Namespace
