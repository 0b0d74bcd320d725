' Drives a personal day/week planner: it loads the current user's tasks for a date interval into a
' grouped list (Entries) and builds a calendar (Appointments) from tasks, meetings, service trips,
' meeting alternatives and use requests. Changing the interval, grouping or any filter reloads
' entries first and then appointments on a background task, while BusyOperations and the loading
' notification service track progress. Selection flows one way, from calendar appointment to list
' entry to the TaskDetail child view model. Edits raised by appointments are marked as changed in
' the unit of work and saved through the AutoSave base. InitializeAsync must run first so smart
' views, notes, use requests and both collections are populated.
Imports System.Collections.ObjectModel
Imports ViewModels.Solrotro.Tasks
Imports HumanResourcesEnums
Imports ViewModels.Services
Imports Models.Common
Imports Models.Tasks
Imports Models.TaskManagement
Imports Models.MeetingManagement
Imports Models.Solrotro
Imports Models.Grouping
Imports Models.Solrotro.MyDay
Imports Models.ServiceTrips
Imports Models.UseRequests

Namespace Solrotro.MyDay
Partial Public Class MyDayViewModel
    Inherits AutoSaveViewModelBase

#Region "Fields"
    ''' <summary>
    ''' Required unit of work; every data query and every MarkAsChanged/Delete goes through it.
    ''' </summary>
    Private _repository As ISolrotroUnitOfWork
    ''' <summary>
    ''' Optional, so every use below is null-conditional; without it there is no employment id and
    ''' the load methods leave the collections unchanged.
    ''' </summary>
    Private _services As IServicesFactory
    ''' <summary>
    ''' Optional command factory; when Nothing, CanCreateTask and CanCreateMeeting are False.
    ''' </summary>
    Private _commands As ISolrotroCommandFactory
#End Region

#Region "ViewModels"
    Public ReadOnly Property TaskDetail As ViewModels.TaskManagement.FlatTaskViewModel
    Public ReadOnly Property Notes As ViewModels.Notes.NotesViewModel
    Public ReadOnly Property SmartViews As ViewModels.Solrotro.Tasks.SelectSmartViewViewModel
    Public ReadOnly Property UseRequests As ViewModels.UseRequests.EmploymentUseRequestsViewModel
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Only repository is checked for Nothing; the child view models come from viewmodelsFactory,
    ''' which must return non-null instances because each is used immediately.
    ''' </summary>
    Public Sub New(repository As ISolrotroUnitOfWork, viewmodelsFactory As ISolrotroViewModelsFactory, Optional services As IServicesFactory = Nothing, Optional commands As ISolrotroCommandFactory = Nothing)
        _repository = ArgumentNull(repository, NameOf(repository), ".ctor")
        _services = services
        _commands = commands

        ' Registers this view model as listener on each child; the smart view selector instead
        ' uses an event that triggers a full reload.
        _TaskDetail = viewmodelsFactory.GetFlatTaskEditViewModel(False, Nothing)
        Me.TaskDetail.AddListener(Me)
        _Notes = viewmodelsFactory.GetNotesViewModel()
        Me.Notes.AddListener(Me)
        _UseRequests = viewmodelsFactory.GetEmploymentUseRequestsViewModel()
        Me.UseRequests.AddListener(Me)
        _SmartViews = viewmodelsFactory.GetSelectSmartViewsViewModel()
        AddHandler Me.SmartViews.SmartViewChanged, AddressOf Me.SmartViewChanged

        ' Display names come from the enum names service; with no services factory the lambda
        ' yields Nothing for every name.
        _GroupingTypes = NameValuePair(Of GroupingTyp).CreateList(Function(s As GroupingTyp) _services?.GetEnumNamesService()?.GetName(s))

        _ViewModeValues = NameValuePair(Of ViewModes).CreateList(Function(s As ViewModes) _services?.GetEnumNamesService()?.GetName(s))
    End Sub

    Private Sub SmartViewChanged(sender As Object, smartview As SmartView)
        Call Me.TryLoadIntervalDataAsync()
    End Sub
#End Region

#Region "GroupingTyp"
    ''' <summary>
    ''' Get a List of possible GroupingTypes
    ''' </summary>
    Public ReadOnly Property GroupingTypes As List(Of NameValuePair(Of GroupingTyp))

    ''' <summary>
    ''' Get or set the SelectedGroupingTyp
    ''' </summary>
    Public Property SelectedGroupingTyp As GroupingTyp
        Get
            Return _selectedGroupingTyp
        End Get
        Set(value As GroupingTyp)
            ' Only a real change notifies and reloads, so assigning the same grouping twice costs
            ' no query.
            If Not Object.Equals(_selectedGroupingTyp, value) Then
                _selectedGroupingTyp = value
                OnPropertyChanged(NameOf(SelectedGroupingTyp))
                Call Me.TryLoadIntervalDataAsync()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Default grouping; GetEntries reads this field to pick the group service.
    ''' </summary>
    Private _selectedGroupingTyp As GroupingTyp = GroupingTyp.Context
#End Region

#Region "ViewMode"

    ''' <summary>
    ''' Event to Change the Mode of the MyDayViewModel
    ''' </summary>
    ''' <param name="mode">The New ViewMode as ViewModes</param>
    Public Event ViewModeChanged(ByVal sender As Object, ByVal mode As ViewModes)

    ''' <summary>
    ''' Raise the ViewModeChanged Event
    ''' </summary>
    ''' <param name="mode">The New ViewMode as ViewModes</param>
    Private Sub OnViewModeChanged(ByVal mode As ViewModes)
        RaiseEvent ViewModeChanged(Me, mode)
    End Sub

    ''' <summary>
    ''' Get a List of possible ViewModes
    ''' </summary>
    Public ReadOnly Property ViewModeValues As List(Of NameValuePair(Of ViewModes))

    ''' <summary>
    ''' Get or set the ViewMode
    ''' </summary>
    Public Property ViewMode As ViewModes
        Get
            Return _viewMode
        End Get
        Set(value As ViewModes)
            ' Unlike the filters, a view mode change only notifies listeners and does not reload
            ' data.
            If _viewMode <> value Then
                _viewMode = value
                OnPropertyChanged(NameOf(ViewMode))
                OnViewModeChanged(value)
            End If
        End Set
    End Property
    Private _viewMode As ViewModes = ViewModes.Simple
#End Region

#Region "Interval"
    ''' <summary>
    ''' Event to Change the Interval of the MyDayViewModel
    ''' </summary>
    ''' <param name="week">The Interval of the MyDayViewModel</param>
    Public Event IntervalChanged(ByVal week As DateSpan)

    ''' <summary>
    ''' Raise the IntervalChanged Event
    ''' </summary>
    Private Sub OnIntervalChanged(ByVal week As DateSpan)
        RaiseEvent IntervalChanged(week)
    End Sub

    ''' <summary>
    ''' Get or set the MyDay Interval
    ''' </summary>
    Public Property Interval As DateSpan
        Get
            Return _interval
        End Get
        Set(value As DateSpan)
            ' A Nothing _interval counts as changed: Nothing?.Equals gives Nothing, the If turns
            ' it into False, and Not makes the test True. An equal DateSpan skips the notify and
            ' reload.
            If Not If(_interval?.Equals(value), False) Then
                _interval = value
                OnPropertyChanged(NameOf(Interval))
                OnIntervalChanged(value)
                Call Me.TryLoadIntervalDataAsync()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Evaluated once at construction, so the default interval is the week containing the day the
    ''' view model was created.
    ''' </summary>
    Private _interval As New DateSpan(GetFirstDayOfWeek(Date.Today), GetLastDayOfWeek(Date.Today))

    ''' <summary>
    ''' Reads the backing field directly; callers that can see a Nothing interval check _interval
    ''' first, as LoadAppointmentsAsync and GetEntryCounts do.
    ''' </summary>
    Private ReadOnly Property IntervalStart As Date
        Get
            Return _interval.Start
        End Get
    End Property

    Public ReadOnly Property IntervalEnd As Date
        Get
            Return _interval.End
        End Get
    End Property
#End Region

#Region "Filter"
    ''' <summary>
    ''' Get or set the IncludeCreatedTasks
    ''' </summary>
    Public Property IncludeCreatedTasks As Boolean
        Get
            Return _includeCreatedTasks
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_includeCreatedTasks, value) Then
                _includeCreatedTasks = value
                OnPropertyChanged(NameOf(IncludeCreatedTasks))
                Call Me.TryLoadIntervalDataAsync()
            End If
        End Set
    End Property
    Private _includeCreatedTasks As Boolean = False

    ''' <summary>
    ''' Get or set the IncludeCompletedTasks
    ''' </summary>
    Public Property IncludeCompletedTasks As Boolean
        Get
            Return _includeCompletedTasks
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_includeCompletedTasks, value) Then
                _includeCompletedTasks = value
                OnPropertyChanged(NameOf(IncludeCompletedTasks))
                Call Me.TryLoadIntervalDataAsync()
            End If
        End Set
    End Property
    Private _includeCompletedTasks As Boolean = False

    ''' <summary>
    ''' Get or set the IncludeArchivedTasks
    ''' </summary>
    Public Property IncludeArchivedTasks As Boolean
        Get
            Return _includeArchivedTasks
        End Get
        Set(value As Boolean)
            If Not Object.Equals(_includeArchivedTasks, value) Then
                _includeArchivedTasks = value
                OnPropertyChanged(NameOf(IncludeArchivedTasks))
                Call Me.TryLoadIntervalDataAsync()
            End If
        End Set
    End Property
    Private _includeArchivedTasks As Boolean = False

    ''' <summary>
    ''' Get or set the FilterSmartviews
    ''' </summary>
    Public Property FilterSmartviews As Boolean
        Get
            Return _filterSmartViews
        End Get
        Set(value As Boolean)
            ' Toggling this decides whether the selected smart view is passed to the task and
            ' appointment queries, so it reloads both.
            If _filterSmartViews <> value Then
                _filterSmartViews = value
                OnPropertyChanged(NameOf(FilterSmartviews))
                Call Me.TryLoadIntervalDataAsync()
            End If
        End Set
    End Property
    Private _filterSmartViews As Boolean = False
#End Region

#Region "Entries"
    ''' <summary>
    ''' Event to indicated that the SelectedEntry is changed
    ''' </summary>
    Public Event SelectedEntryChanged(ByVal entry As ListEntry)

    ''' <summary>
    ''' Raise the SelectedEntryChanged Event
    ''' </summary>
    Private Sub OnSelectedEntryChanged(ByVal entry As ListEntry)
        RaiseEvent SelectedEntryChanged(entry)
    End Sub

    ''' <summary>
    ''' Event to indicated that the Entries are changed
    ''' </summary>
    Public Event EntriesChanged()

    ''' <summary>
    ''' Raise the EntriesChanged Event
    ''' </summary>
    Private Sub OnEntriesChanged()
        RaiseEvent EntriesChanged()
    End Sub

    Public Event MyDayEntriesCountChanged(ByVal sender As Object, ByVal count As Integer)

    Private Sub OnMyDayEntriesCountChanged(count As Integer)
        RaiseEvent MyDayEntriesCountChanged(Me, count)
    End Sub

    ''' <summary>
    ''' Get or set the tasks in binded Collection of MyDay Tasks
    ''' </summary>
    Public Property Entries As ObservableCollection(Of ListEntry)
        Get
            Return _entries
        End Get
        Set(value As ObservableCollection(Of ListEntry))
            If Not Object.Equals(_entries, value) Then
                _entries = value
                OnPropertyChanged(NameOf(Entries))
                Call OnEntriesChanged()
                ' Only task entries are counted, not group header entries; e.g. 3 tasks under 2
                ' group headers report 3, matching GetEntryCounts, which counts ungrouped tasks.
                Call OnMyDayEntriesCountChanged(If(value Is Nothing, 0, (From s In value Where s.Typ = ListEntry.EntryTyp.Task).Count()))
                ' Reselects the first entry of the new list; after sorting this may be a group
                ' header, in which case SetTaskDetailAsync leaves TaskDetail unchanged.
                SelectedEntry = If(value Is Nothing, Nothing, value.FirstOrDefault)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts empty rather than Nothing, so lookups such as SelectEntryFromAppointment work before
    ''' the first load.
    ''' </summary>
    Private _entries As New ObservableCollection(Of ListEntry)

    Public Property SelectedEntry As ListEntry
        Get
            Return _selectedEntry
        End Get
        Set(value As ListEntry)
            If Not Object.Equals(_selectedEntry, value) Then

                _selectedEntry = value

                OnPropertyChanged(NameOf(SelectedEntry))
                ' IsEntrySelected, IsTaskSelected and CanDeleteTask are derived from
                ' _selectedEntry and have no setters, so they are announced here.
                OnPropertyChanged(NameOf(IsEntrySelected))
                OnPropertyChanged(NameOf(IsTaskSelected))
                OnPropertyChanged(NameOf(CanDeleteTask))

                Call OnSelectedEntryChanged(value)
                ' SetTaskDetailAsync is an Async Sub; the setter returns before the task detail
                ' finishes loading.
                Call Me.SetTaskDetailAsync(value)
            End If
        End Set
    End Property
    Private _selectedEntry As ListEntry

    Public ReadOnly Property IsEntrySelected As Boolean
        Get
            Return _selectedEntry IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsTaskSelected As Boolean
        Get
            Return Me.IsEntrySelected AndAlso _selectedEntry.Typ = ListEntry.EntryTyp.Task
        End Get
    End Property

    ''' <summary>
    ''' Event to indicated that the Appointments are changed
    ''' </summary>
    Public Event AppointmentsChanged()

    ''' <summary>
    ''' Raise the AppointmentsChanged Event
    ''' </summary>
    Private Sub OnAppointmentsChanged()
        RaiseEvent AppointmentsChanged()
    End Sub

    ''' <summary>
    ''' Event to indicated that the SelectedAppointment is changed
    ''' </summary>
    Public Event SelectedAppointmentChanged(ByVal appointment As Appointment)

    ''' <summary>
    ''' Raise the SelectedAppointmentChanged Event
    ''' </summary>
    Private Sub OnSelectedAppointmentChanged(ByVal appointment As Appointment)
        RaiseEvent SelectedAppointmentChanged(appointment)
    End Sub

    ''' <summary>
    ''' Get or set the appointments in binded Collection of MyDay Tasks
    ''' </summary>
    Public Property Appointments As ObservableCollection(Of Appointment)
        Get
            Return _appointments
        End Get
        Set(value As ObservableCollection(Of Appointment))
            If Not Object.Equals(_appointments, value) Then
                ' Detaches the old items before swapping and attaches to the new ones, so only
                ' appointments in the current collection route edits back to this view model and
                ' old items are not kept subscribed.
                Call Me.RemoveAppointmentHandlers()
                _appointments = value
                Call Me.AddAppointmentHandlers()
                OnPropertyChanged(NameOf(Appointments))
                ' Selecting the first appointment cascades through SelectEntryFromAppointment and
                ' may change SelectedEntry as well.
                SelectedAppointment = If(value Is Nothing, Nothing, value.FirstOrDefault)
                OnAppointmentsChanged()
            End If
        End Set
    End Property

    Private _appointments As New ObservableCollection(Of Appointment)

    Private Sub AddAppointmentHandlers()
        ' Only items present at assignment time are subscribed; ChangeTaskData subscribes
        ' appointments it adds later by hand.
        For Each appointment In _appointments
            AddHandler appointment.MeetingChanged, AddressOf Me.HandleAppointmentMeetingChanged
            AddHandler appointment.TaskChanged, AddressOf Me.HandleAppointmentTaskChanged
            AddHandler appointment.ServiceTripChanged, AddressOf Me.HandleServiceTripChanged
        Next
    End Sub
    Private Sub RemoveAppointmentHandlers()
        For Each appointment In _appointments
            RemoveHandler appointment.MeetingChanged, AddressOf Me.HandleAppointmentMeetingChanged
            RemoveHandler appointment.TaskChanged, AddressOf Me.HandleAppointmentTaskChanged
            RemoveHandler appointment.ServiceTripChanged, AddressOf Me.HandleServiceTripChanged
        Next
    End Sub

    Public Property SelectedAppointment As Appointment
        Get
            Return _selectedAppointment
        End Get
        Set(value As Appointment)
            If Not Object.Equals(_selectedAppointment, value) Then

                _selectedAppointment = value

                OnPropertyChanged(NameOf(SelectedAppointment))
                OnPropertyChanged(NameOf(IsAppointmentSelected))

                Call OnSelectedAppointmentChanged(value)
                Call Me.SelectEntryFromAppointment(value)
            End If
        End Set
    End Property
    Private _selectedAppointment As Appointment

    Public ReadOnly Property IsAppointmentSelected As Boolean
        Get
            Return Me._selectedAppointment IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsMeetingSelected As Boolean
        Get
            Return Me.IsAppointmentSelected AndAlso _selectedAppointment.Typ = Appointment.AppointmentTyp.Meeting
        End Get
    End Property

    ''' <summary>
    ''' Task appointments select the list entry with the same id; use request appointments select
    ''' the matching request in the UseRequests child by UseAcquisitionId; other types leave both
    ''' selections as they are. A Nothing appointment changes nothing.
    ''' </summary>
    Private Sub SelectEntryFromAppointment(appointment As Appointment)
        If appointment IsNot Nothing Then
            Select Case appointment.Typ
                Case Appointment.AppointmentTyp.Task
                    Me.SelectedEntry = _entries.FirstOrDefault(Function(s) s.Typ = ListEntry.EntryTyp.Task AndAlso s.Id = appointment.Id)
                Case Appointment.AppointmentTyp.UseRequest
                    Me.UseRequests.SelectedUseRequest = Me.UseRequests.UseRequests.FirstOrDefault(Function(s) s.UseAcquisitionId = appointment.UseRequest.UseAcquisitionId)
            End Select

        End If
    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' Builds the grouped list: collects the distinct TaskData of the task entries, clears their
    ''' previous groupings, lets the service for the selected grouping assign groups and return
    ''' them, wraps each distinct group as a header entry, and merges headers with tasks ordered by
    ''' Sort. If no case matches, tempGroups stays empty and the list has no headers.
    ''' </summary>
    Private Function GetEntries(tasks As IEnumerable(Of ListEntry)) As ObservableCollection(Of ListEntry)

        Dim taskDatas As IEnumerable(Of TaskData) = (From s In tasks Where s.Typ = ListEntry.EntryTyp.Task Select s.TaskData).Distinct

        ' Clearing first keeps group assignments from a previous grouping type from mixing with
        ' the new ones.
        Call ViewModels.Grouping.GroupServiceBase.ClearGroupings(taskDatas)

        Dim tempGroups As IEnumerable(Of IGroupable) = New IGroupable() {}

        Select Case _selectedGroupingTyp
            Case GroupingTyp.Context
                Dim groupService = _services?.GetGroupingServiceFactory()?.GetTaskContextGroupService()
                groupService.SetGroupings(taskDatas)
                tempGroups = groupService.GetGroupings(taskDatas)
            Case GroupingTyp.Date
                Dim groupService = _services?.GetGroupingServiceFactory()?.GetDateGroupService()
                groupService.SetGroupings(taskDatas)
                tempGroups = groupService.GetGroupings(taskDatas)
            Case GroupingTyp.Folder
                Dim groupService = _services?.GetGroupingServiceFactory()?.GetTaskFolderGroupService()
                groupService.SetGroupings(taskDatas)
                tempGroups = groupService.GetGroupings(taskDatas)
            Case GroupingTyp.Project
                Dim groupService = _services?.GetGroupingServiceFactory()?.GetCustomerProjectGroupService()
                groupService.SetGroupings(taskDatas)
                tempGroups = groupService.GetGroupings(taskDatas)
            Case GroupingTyp.Type
                Dim groupService = _services?.GetGroupingServiceFactory()?.GetTypeGroupService()
                groupService.SetGroupings(taskDatas)
                tempGroups = groupService.GetGroupings(taskDatas)
        End Select

        ' Several tasks can return the same group object, so GroupableComparer reduces them to one
        ' header per group before wrapping.
        Dim groups As List(Of ListEntry) = (From group In tempGroups.Distinct(New ViewModels.Grouping.GroupableComparer()) Select New ListEntry(group)).ToList()
        ' Root tasks (no parent) are marked as children of their group header rather than of
        ' another task.
        For Each existingParent In (From s In tasks Where s.Typ = ListEntry.EntryTyp.Task AndAlso s.TaskData.ParentUID = Guid.Empty)
            existingParent.ParentIdType = ListEntry.ParentType.Context
        Next
        ' Union also drops duplicate entries by their default equality before the sort by Sort
        ' places headers and tasks.
        Dim tempResult As IEnumerable(Of ListEntry) = tasks.Union(groups)

        Dim result As List(Of ListEntry) = (From s In tempResult Order By s.Sort).ToList()
        Return New ObservableCollection(Of ListEntry)(result)
    End Function

    ''' <summary>
    ''' includeCreated and the smart view go to the repository query; archived and completed states
    ''' are filtered here. E.g. includeArchived False and includeCompleted True drops Archiviert
    ''' tasks but keeps Erledigt ones.
    ''' </summary>
    Private Function GetTaskEntries(employmentId As Guid, intervalStart As Date, intervalEnd As Date, includeArchived As Boolean, includeCompleted As Boolean, includeCreated As Boolean, smartview As SmartView) As IList(Of ListEntry)
        Return (From task In Me._repository.Tasks.GetMyDayTasks(employmentId, intervalStart, intervalEnd, includeCreated, smartview)
                Where (includeArchived OrElse task.StateType <> AufgabenStatusInternals.Archiviert) AndAlso (includeCompleted OrElse Not task.StateType = AufgabenStatusInternals.Erledigt)
                Select ListEntry.Create(task)).ToList()
    End Function

    ''' <summary>
    ''' Assembles the calendar from five sources for one employment and interval, then keeps only
    ''' items whose start is not after their end.
    ''' </summary>
    Private Function GetAppointements(employmentId As Guid, intervalStart As Date, intervalEnd As Date, smartview As SmartView) As ObservableCollection(Of Appointment)
        Dim entries As IList(Of ListEntry) = GetTaskEntries(employmentId, intervalStart, intervalEnd, _includeArchivedTasks, _includeCompletedTasks, _includeCreatedTasks, smartview)
        ' A task becomes an appointment only with both planned dates and a strictly positive
        ' length; a task planned 09:00 to 09:00 or with only a start appears in the list but not
        ' in the calendar.
        Dim tasks = (From task In entries Where task.TaskData.PlannedStart.HasValue AndAlso task.TaskData.PlannedEnd.HasValue AndAlso task.TaskData.PlannedEnd.Value > task.TaskData.PlannedStart.Value Select Appointment.Create(task.TaskData))

        Dim meetingFilter = New Models.MeetingManagement.MeetingListFilter() With {.EmploymentID = employmentId, .StartDate = intervalStart, .EndDate = intervalEnd}
        Dim meetings = Me._repository.MeetingListRepository.GetMeetings(meetingFilter)
        Dim appointments = (From meeting As ListMeeting In meetings Select Appointment.Create(meeting))

        ' At this point appointments holds only meeting appointments, so every item has a Meeting;
        ' its ids select the service trips and meeting alternatives belonging to those meetings.
        Dim meetingids = (From s In appointments Select s.Meeting.MeetingUID).Distinct()
        Dim trips = Me._repository.ServiceTrips.ServiceTrips.GetMeetingCalendarServiceTrips(meetingids, employmentId)
        Dim tripappointments = (From trip As ServiceTrip In trips Select Appointment.Create(trip))

        Dim meetingAlternatives = Me._repository.MeetingAlternatives.GetMeetingAlternatives(meetingids)
        Dim meetingAlternativeAppointments = (From alternative In meetingAlternatives Select Appointment.Create(alternative))

        ' Use requests are queried by interval directly and do not depend on the smart view.
        Dim useRequests = Me._repository.UseRequests.GetEmploymentUseRequests(employmentId, intervalStart, intervalEnd)
        Dim useRequestAppointments = (From request In useRequests Select Appointment.Create(request))

        ' Union merges the sequences and drops duplicates by Appointment's default equality; the
        ' queries run lazily when the collection below is built.
        Dim result = appointments.Union(tasks).Union(tripappointments).Union(meetingAlternativeAppointments).Union(useRequestAppointments)
        Dim validAppointments = (From s In result Where s.StartDate <= s.EndDate)

        Return New ObservableCollection(Of Appointment)(validAppointments)
    End Function
#End Region

#Region "Counts"
    Public ReadOnly Property CanCreateTask As Boolean
        Get
            ' Asks the factory each time, so availability follows the command factory.
            Return _commands?.GetCreateTaskCommand() IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Bound alongside SelectedEntry, whose setter raises PropertyChanged for this name.
    ''' </summary>
    Public ReadOnly Property CanDeleteTask As Boolean
        Get
            Return Me.IsTaskSelected
        End Get
    End Property

    ''' <summary>
    ''' With a task selected, the new task is built from that task's data; otherwise it starts blank
    ''' with the user as creator. Either way it is shown in MyDay, is of kind Normal, and takes the
    ''' given planned dates only when they are not Nothing, keeping the existing values otherwise.
    ''' </summary>
    Private Function GetNewTaskData(employmentId As Guid, plannedFrom As Date?, plannedUntil As Date?) As NewTaskData
        Dim result As NewTaskData = Nothing

        If Me.IsTaskSelected Then
            result = New NewTaskData(_selectedEntry.TaskData, employmentId) With {
                .EditorUID = employmentId             'Damit wird der Editor als wer die Aufgabe angelegt hat angegeben
            }
        Else
            result = New NewTaskData() With {
                .CreatorEmploymentUID = employmentId,
                .EditorUID = employmentId
            }
        End If

        With result
            .MyDay = TaskInMyDayAnzeigen.Anzeigen
            .PlannedFrom = If(plannedFrom Is Nothing, .PlannedFrom, plannedFrom)
            .PlannedTo = If(plannedUntil Is Nothing, .PlannedTo, plannedUntil)
            .Kind = TaskArten.Normal
        End With

        Return If(result, New NewTaskData())
    End Function

    ''' <summary>
    ''' Requires a create command and a known employment id; only a True result from CreateTask
    ''' reloads entries and then appointments, since a Nothing or False result counts as failure in
    ''' the If.
    ''' </summary>
    Public Async Function CreateTaskAsync(Optional ByVal plannedStart? As Date = Nothing, Optional plannedEnd? As Date = Nothing) As Task
        Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

        If Me.CanCreateTask AndAlso employmentId IsNot Nothing Then
            Dim newTaskData As NewTaskData = Me.GetNewTaskData(employmentId.Value, plannedFrom:=plannedStart, plannedUntil:=plannedEnd)

            If _commands?.GetCreateTaskCommand()?.CreateTask(newTaskData, Nothing) Then
                Await Me.LoadEntriesAsync()
                Await Me.LoadAppointmentsAsync()
            End If
        End If
    End Function

    ''' <summary>
    ''' Delete the selected the Task from the Tasks
    ''' </summary>
    Public Sub DeleteTask()
        ' CanDeleteTask guarantees _selectedEntry is a task entry, so TaskData is available.
        If Me.CanDeleteTask Then
            _repository.Tasks.Delete(_selectedEntry.TaskData)
            ' TryLoadIntervalDataAsync is an Async Sub and returns at its first Await, so the
            ' reload finishes after this method returns.
            Call Me.TryLoadIntervalDataAsync()
            ' Setting HasChanges before OnSaveChanges lets the AutoSave base persist the deletion.
            Me.HasChanges = True
            Call Me.OnSaveChanges()

            SelectedEntry = Entries.FirstOrDefault()
        End If
    End Sub

    Private Sub HandleAppointmentTaskChanged(sender As Object, task As TaskData)
        Call Me.ChangeTaskData(task)
    End Sub

    ''' <summary>
    ''' Applies an edited task everywhere it is shown: persists it, updates or adds its calendar
    ''' appointment, copies it into the matching list entry and refreshes TaskDetail when that shows
    ''' the same object. A Nothing task is ignored.
    ''' </summary>
    Public Sub ChangeTaskData(task As TaskData)
        If task IsNot Nothing Then
            _repository.Tasks.MarkAsChanged(task)
            Me.HasChanges = True
            Call Me.OnSaveChanges()

            Dim date1 = Date.Now

            ' The appointment is touched only when the task starts inside the interval and ends
            ' inside it or has no end; e.g. for interval Mon–Sun a task starting Tuesday with no
            ' end is updated or added. Outside the interval the appointment collection is left
            ' unchanged.
            If task.PlannedStart IsNot Nothing Then
                If task.PlannedStart >= IntervalStart Then
                    If task.PlannedEnd Is Nothing OrElse task.PlannedEnd <= IntervalEnd Then

                        Dim appointment = Me._appointments.FirstOrDefault(Function(s) s.Typ = Models.Solrotro.MyDay.Appointment.AppointmentTyp.Task AndAlso s.Task.TaskUID = task.TaskUID)

                        If appointment IsNot Nothing Then
                            appointment.Task = task
                        Else
                            ' This appointment is added after AddAppointmentHandlers ran, so it
                            ' needs its own handlers to report later edits.
                            Dim newAppointment = Appointment.Create(task)
                            AddHandler newAppointment.MeetingChanged, AddressOf Me.HandleAppointmentMeetingChanged
                            AddHandler newAppointment.TaskChanged, AddressOf Me.HandleAppointmentTaskChanged
                            AddHandler newAppointment.ServiceTripChanged, AddressOf Me.HandleServiceTripChanged
                            Call Me._appointments.Add(newAppointment)
                        End If
                    End If
                End If
            End If

            ' Copies into the existing list entry's TaskData rather than replacing the entry, so
            ' the list keeps its grouping and selection.
            Me._entries.FirstOrDefault(Function(s) s.Typ = ListEntry.EntryTyp.Task AndAlso s.Id = task.TaskUID).TaskData.CopyFrom(task)

            Call Me.OnEntriesChanged()

            ' Reference equality on the task object; only the detail currently showing this task
            ' is refreshed.
            If Object.Equals(TaskDetail.Task, task) Then
                TaskDetail.OnPropertyChangedTaskDetail()
            End If
        End If
    End Sub

#End Region

#Region "QuickMeeting"
    Public ReadOnly Property CanCreateMeeting As Boolean
        Get
            Return _commands?.GetCreateMeetingCommand() IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The current user is the sole participant; a fresh MeetingUID is generated for every preset.
    ''' </summary>
    Private Function GetMeetingPreset(employmentId As Guid, from As Date, until As Date) As QuickMeetingPreset
        Dim result As New QuickMeetingPreset()
        With result
            .Participants = {employmentId}
            .EndDate = until
            .StartDate = from
            .Type = TerminArten.Normal
            .MeetingUID = Guid.NewGuid()
        End With

        Return result
    End Function

    Public Async Function CreateMeetingAsync(from As Date, until As Date) As Task
        Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

        If Me.CanCreateMeeting AndAlso employmentId IsNot Nothing Then
            Dim meetingPreset As QuickMeetingPreset = Me.GetMeetingPreset(employmentId.Value, from:=from, until:=until)
            Dim createdMeeting = _commands?.GetCreateMeetingCommand()?.QuickCreateMeeting(meetingPreset)

            ' A created meeting only affects the calendar, so entries are not reloaded.
            If createdMeeting IsNot Nothing Then
                Await Me.LoadAppointmentsAsync()
            End If
        End If
    End Function

    Private Sub HandleAppointmentMeetingChanged(sender As Object, meeting As ListMeeting)
        Call Me.ChangeMeetingData(meeting)
    End Sub

    ''' <summary>
    ''' Loads the stored meeting by its UID and copies only the start and end times from the list
    ''' meeting before marking it changed and saving; other edits on the list meeting are not
    ''' carried over.
    ''' </summary>
    Public Sub ChangeMeetingData(meeting As ListMeeting)
        If meeting IsNot Nothing Then
            Dim m = Me._repository.Meetings.GetMeeting(meeting.MeetingUID)
            m.Begin = meeting.StartTime
            m.End = meeting.EndTime
            Me._repository.Meetings.MarkAsChanged(m)
            Me.HasChanges = True
            Call Me.OnSaveChanges()
        End If
    End Sub
#End Region

#Region "Trips"

    Private Sub HandleServiceTripChanged(sender As Object, serviceTrip As ServiceTrip)
        Call Me.ChangeServiceTripData(serviceTrip)
    End Sub

    ''' <summary>
    ''' The appointment has already changed the trip object, so it only needs marking as changed and
    ''' saving.
    ''' </summary>
    Public Sub ChangeServiceTripData(serviceTrip As ServiceTrip)
        If serviceTrip IsNot Nothing Then
            _repository.ServiceTrips.ServiceTrips.MarkAsChanged(serviceTrip)
            Me.HasChanges = True
            Call Me.OnSaveChanges()
        End If
    End Sub
#End Region

#Region "Load Data"
    ''' <summary>
    ''' Set the TaskDetail of the current MyDay Task
    ''' </summary>
    Private Async Sub SetTaskDetailAsync(task As ListEntry)
        ' Group header entries have no task data and leave TaskDetail showing the previous task.
        If task IsNot Nothing AndAlso task.Typ = ListEntry.EntryTyp.Task Then
            Await Me.TaskDetail.SetTask(task.TaskData)
        End If
    End Sub

    ''' <summary>
    ''' Smart views load first because the entry and appointment loads read SmartViews.SmartView
    ''' when FilterSmartviews is on. Within this class notes are loaded only here, for the interval
    ''' current at that time.
    ''' </summary>
    Public Async Function InitializeAsync() As Task
        Await Me.SmartViews.LoadSmartViewsAsync(TaskSelectionListContents.FutureTasks, False)

        If Me.SmartViews.IsSmartViewSelected Then
            Me.SmartViews.SetVisibleSmartView(Me.SmartViews.SmartView.ViewUID)
        End If


        Await Me.TaskDetail.InitializeAsync()
        Await Me.Notes.LoadNotesAsync(Me.IntervalStart, Me.IntervalEnd)
        Await UseRequests.LoadEmploymentUseRequests()
        Await Me.LoadEntriesAsync()
        Await Me.LoadAppointmentsAsync()
    End Function

    ''' <summary>
    ''' Async Sub so property setters and event handlers can start a reload without awaiting it;
    ''' LoadIntervalDataAsync is the awaitable form for outside callers.
    ''' </summary>
    Private Async Sub TryLoadIntervalDataAsync()
        Await Me.LoadEntriesAsync()
        Await Me.LoadAppointmentsAsync()
    End Sub

    Public Async Function LoadIntervalDataAsync() As Task
        Await Me.LoadEntriesAsync()
        Await Me.LoadAppointmentsAsync()
    End Function

    ''' <summary>
    ''' Each load increments BusyOperations and decrements it in Finally, so overlapping loads keep
    ''' the count balanced even on errors, which go to the exception handler instead of the caller.
    ''' </summary>
    Private Async Function LoadEntriesAsync() As Task
        Try
            Me.BusyOperations += 1
            _services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingMyDayTasks)

            Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

            If employmentId IsNot Nothing Then
                ' The smart view is applied only when one is selected and FilterSmartviews is on;
                ' it is read before the background task starts.
                Dim smartview As SmartView = If(Me.SmartViews.IsSmartViewSelected AndAlso _filterSmartViews, Me.SmartViews.SmartView, Nothing)
                ' Querying and grouping run on a thread-pool task; the assignment to Entries runs
                ' after the Await, on the captured synchronization context if there is one, and
                ' raises the entries and count events.
                Me.Entries = Await Task.Factory.StartNew(Function()
                                                             Dim items As IList(Of ListEntry) = Me.GetTaskEntries(employmentId.Value, Me.IntervalStart, Me.IntervalEnd, _includeArchivedTasks, _includeCompletedTasks, Me._includeCreatedTasks, smartview)
                                                             Return Me.GetEntries(items)
                                                         End Function)
            End If

        Catch ex As Exception
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMyDayAppointments, ex, NameOf(LoadEntriesAsync))
        Finally
            Me.BusyOperations -= 1
            _services?.GetLoadingNotificationService()?.EndLoading(Me)
        End Try
    End Function

    Private Async Function LoadAppointmentsAsync() As Task
        Try
            Me.BusyOperations += 1
            _services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingMyDayAppointments)

            Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

            ' Also requires an interval, since IntervalStart and IntervalEnd read _interval
            ' without a Nothing check.
            If employmentId IsNot Nothing AndAlso _interval IsNot Nothing Then
                Dim smartview As SmartView = If(Me.SmartViews.IsSmartViewSelected AndAlso _filterSmartViews, Me.SmartViews.SmartView, Nothing)
                Me.Appointments = Await Task.Factory.StartNew(Function() Me.GetAppointements(employmentId.Value, Me.IntervalStart, Me.IntervalEnd, smartview))
            End If
        Catch ex As Exception
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMyDayAppointments, ex, NameOf(LoadAppointmentsAsync))
        Finally
            Me.BusyOperations -= 1
            _services?.GetLoadingNotificationService()?.EndLoading(Me)
        End Try
    End Function

    ''' <summary>
    ''' Counts tasks without smart view filtering and without grouping; returns 0 when there is no
    ''' employment id or interval.
    ''' </summary>
    Private Function GetEntryCounts() As Integer
        Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

        If employmentId Is Nothing OrElse _interval Is Nothing Then
            Return 0
        Else
            Dim items As IList(Of ListEntry) = Me.GetTaskEntries(employmentId.Value, Me.IntervalStart, Me.IntervalEnd, _includeArchivedTasks, _includeCompletedTasks, _includeCreatedTasks, Nothing)
            Return items.Count
        End If
    End Function

    Private Sub SetEntryCounts(count As Integer)
        OnMyDayEntriesCountChanged(count)
    End Sub

    ''' <summary>
    ''' With a lazy loading service the count query is queued with SetEntryCounts as its callback;
    ''' otherwise it runs on a thread-pool task and the result is reported after the Await.
    ''' </summary>
    Public Async Sub LoadCountsInBackground()
        Dim service = _services?.GetLazyLoadingService()
        If service IsNot Nothing Then
            service.AddLazyJobToStack(Of Integer)(AddressOf Me.GetEntryCounts, AddressOf Me.SetEntryCounts)
        Else
            Dim count = Await Task.Factory.StartNew(Function() GetEntryCounts())
            Me.SetEntryCounts(count)
        End If
    End Sub
#End Region

End Class
End Namespace
