' Coordinates a task board screen whose tasks are narrowed by one of four list modes (customer
' project, sprint, team, employment), each backed by a filter view model that supplies the task
' predicate, the item ids to load and a link id for the side tabs. InitializeAsync is the entry
' point for a mode switch. It saves the previous mode's selections, loads smart views, metadata
' and the list view model on a mode's first use, restores selections and user defaults, fills
' new-task and meeting presets, and then loads tasks. Afterwards, events from the bound filter
' view model and the smart view selection trigger ReloadTasks and tab loads. _isReloading and
' _disableReloadFromEvents keep these event-driven reloads from overlapping. SaveCurrentOptions
' writes the current mode's defaults back into the user options and passes them to the auto-save
' base.
Imports Models.Common
Imports Models.ScrumBuckets
Imports Models.TaskManagement
Imports ViewModels.MeetingManagement
Imports ViewModels.Services
Imports Models.Solrotro.Tasks
Imports Models.MeetingManagement
Imports ViewModels.Cashbook
Imports ViewModels.Solrotro.Cashbook
Imports ViewModels.Mails

Namespace Solrotro.Tasks

    ''' <summary>
    ''' Every child view model this class creates registers it through AddListener. The four list
    ''' view models are created lazily in InitializeViewModel, and the two bookings view models on
    ''' first property access. The tab view models and the task board are created in the
    ''' constructor.
    ''' </summary>
    Public Class TaskBoardControllerViewModel
        Inherits AutoSaveViewModelBase
        Private _userEmploymentUID As Guid
        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _viewModelsFactory As ISolrotroViewModelsFactory
        Private _userOptions As SolrotroUserOptions
        Private _services As IServicesFactory

        ''' <summary>
        ''' Order matters here: the task board must exist before InitializeTabViewModels, which
        ''' calls AddListener on it. The smart views view model must exist before InitializeAsync,
        ''' which detaches and attaches its handler. services may be Nothing; every use of it goes
        ''' through null-conditional calls, so loading notices and exception reports are then
        ''' skipped.
        ''' </summary>
        Public Sub New(userEmploymentUID As Guid, viewModelsFactory As ISolrotroViewModelsFactory, Optional serices As IServicesFactory = Nothing,
                       Optional userOptions As SolrotroUserOptions = Nothing)
            _userEmploymentUID = userEmploymentUID
            ' Falls back to a one-element sequence holding Guid.Empty when services, its filter
            ' resolver, or the resolver's result is Nothing. The same fallback applies to
            ' departments on the next line.
            _businesses = If(serices?.GetFilterResolver()?.GetBusinesses(), {Guid.Empty})
            _departments = If(serices?.GetFilterResolver()?.GetDepartments(), {Guid.Empty})

            _viewModelsFactory = viewModelsFactory
            ' A fresh options object is used when none is passed, so SetOptions and
            ' SaveCurrentOptions can work on _userOptions without a Nothing check on the object
            ' itself.
            _userOptions = If(userOptions, New SolrotroUserOptions)
            _services = serices

            ' With no services the dispatcher passed to the factory is Nothing.
            InitializeTaskBoardViewModel(serices?.GetDispatcher)
            InitializeSmartViewsViewModel()
            InitializeTabViewModels(viewModelsFactory)

            ' add listener to Subviewmodels
            EnableHandleSubViewmodels()
        End Sub

        ' TASK BOARD VM
        Public ReadOnly Property TaskBoardViewModel As TaskBoardViewModel
            Get
                Return _taskBoardViewModel
            End Get
        End Property

        ''' <summary>
        ''' Runs only once, because the field is checked first. The summary interval is passed as a
        ''' delegate, so the board asks GetSummaryInterval each time and follows the current mode
        ''' and sprint.
        ''' </summary>
        Private Sub InitializeTaskBoardViewModel(dispatcher As IDispatcher)
            If _taskBoardViewModel Is Nothing Then
                ' The filter is read through the lambda on every call. Rebinding
                ' _activeFilterViewModel in BindFilterViewModel therefore takes effect without
                ' recreating the task board. With no filter bound, as in OverdueTasks mode, every
                ' task of the smart view passes.
                _taskBoardViewModel = _viewModelsFactory.GetTaskBoardViewModel(Function() If(_activeFilterViewModel Is Nothing, New Func(Of BoardTask, Boolean)(Function(task) True), _activeFilterViewModel.GetActiveFilter), dispatcher, AddressOf GetSummaryInterval)
                _taskBoardViewModel.AddListener(Me)
                ' Keeps the selected sprint's task counters in step with the board after a task
                ' changes state; see HandleTaskStateChanged.
                AddHandler _taskBoardViewModel.TaskStateChanged, AddressOf HandleTaskStateChanged
            End If
        End Sub

        ''' <summary>
        ''' Acts only in Sprint mode, only once sprints are initialized, and only while a sprint is
        ''' selected; other modes ignore state changes. For example, a board holding 12 tasks of
        ''' which 5 are completed sets the sprint to 12 total and 5 completed. OnSprintsChanged then
        ''' lets the sprint list show the new counts.
        ''' </summary>
        Private Sub HandleTaskStateChanged(sender As Object, task As BoardTask)
            If ModeInitialized Then
                Select Case _filterListMode
                    Case TaskSelectionListContents.Sprint
                        If _sprintViewModel.IsSprintSelected Then
                            With _sprintViewModel.SelectedSprint
                                .TotalTasks = _taskBoardViewModel.Tasks.TotalCount
                                .CompletedTasks = _taskBoardViewModel.Tasks.CompletedCount
                            End With
                            _sprintViewModel.OnSprintsChanged()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' returns the interval of time for wich the TaskBoard should load tasks for its summaries
        ''' this is mainly the displayed month in the Calendar. For the Sprint View, this is generally the entire Sprint Duration
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSummaryInterval() As Global.Models.Common.DateSpan
            ' In Sprint mode with a selected sprint that has a planned start, the span runs from
            ' that start to one day past the planned end. An open-ended sprint uses today as its
            ' end. For example, a sprint planned from March 3 to March 17 gives March 3 to March
            ' 18.
            Select Case _filterListMode
                Case TaskSelectionListContents.Sprint
                    If _sprintViewModel IsNot Nothing AndAlso _sprintViewModel.IsSprintSelected AndAlso _sprintViewModel.PlannedStart.HasValue Then
                        Return New DateSpan(_sprintViewModel.PlannedStart.Value, If(_sprintViewModel.PlannedEnd, Date.Today).AddDays(1))
                    End If
            End Select

            ' Every other case, including a sprint without a planned start, falls back to the
            ' current month, bounded by the first and last day of today's month.
            Return New DateSpan(GetFirstDayOfMonth(Date.Today), GetLastDayOfMonth(Date.Today))
        End Function

        ' SMARTVIEW VIEWMODEL
        Public ReadOnly Property SmartViewsViewModel As SelectSmartViewViewModel
            Get
                Return _smartViewsViewModel
            End Get
        End Property

        Private Sub InitializeSmartViewsViewModel()
            If _smartViewsViewModel Is Nothing Then
                ' Created once; its SmartViewChanged event is wired in InitializeAsync rather than
                ' here.
                _smartViewsViewModel = _viewModelsFactory.GetSelectSmartViewsViewModel
                _smartViewsViewModel.AddListener(Me)
            End If
        End Sub

        ' BIND GENERIC VIEWMODELS AND FILTERS TO CURRENT LIST VM
        Private _isReloading As Boolean
        Public ReadOnly Property ActiveFilterViewModel As ITaskFilterViewModel
            Get
                Return _activeFilterViewModel
            End Get
        End Property

        Private _selectedFilterItemId As Guid
        ''' <summary>
        ''' The setter is private; the value changes only through OnFocusedFilterContentChanged, and
        ''' PropertyChanged is raised only when the id actually differs.
        ''' </summary>
        Public Property SelectedFilterItemId As Guid
            Get
                Return _selectedFilterItemId
            End Get
            Private Set(value As Guid)
                If _selectedFilterItemId <> value Then
                    _selectedFilterItemId = value
                    OnPropertyChanged("SelectedFilterItemId")
                End If
            End Set
        End Property

        Private _linkId As Guid
        ''' <summary>
        ''' Set from the filter view model's LinkChanged event. Guid.Empty means there is no link,
        ''' and SetTabVisible then loads nothing.
        ''' </summary>
        Public Property LinkId As Guid
            Get
                Return _linkId
            End Get
            Private Set(value As Guid)
                If _linkId <> value Then
                    _linkId = value
                    OnPropertyChanged("LinkId")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The four handlers are removed from the previously bound view model before the new one is
        ''' attached, so only one list view model drives reloads and header updates. Rebinding the
        ''' same instance removes and re-adds its handlers, so they are never attached twice. vm
        ''' must not be Nothing; callers pass a view model that InitializeViewModel has already
        ''' created.
        ''' </summary>
        Private Sub BindFilterViewModel(vm As ITaskFilterViewModel)
            If _activeFilterViewModel IsNot Nothing Then
                RemoveHandler _activeFilterViewModel.FilterChanged, AddressOf OnFilterChanged
                RemoveHandler _activeFilterViewModel.FocusedContentChanged, AddressOf OnFocusedFilterContentChanged
                RemoveHandler _activeFilterViewModel.LinkChanged, AddressOf OnLinkChanged
                RemoveHandler _activeFilterViewModel.HeaderTextChanged, AddressOf OnHeaderTextChanged
            End If

            ' Because the task board reads this field through its filter lambda, this assignment
            ' alone switches the board's filter predicate.
            _activeFilterViewModel = vm

            AddHandler _activeFilterViewModel.FilterChanged, AddressOf OnFilterChanged
            AddHandler _activeFilterViewModel.FocusedContentChanged, AddressOf OnFocusedFilterContentChanged
            AddHandler _activeFilterViewModel.LinkChanged, AddressOf OnLinkChanged
            AddHandler _activeFilterViewModel.HeaderTextChanged, AddressOf OnHeaderTextChanged
        End Sub

        ''' <summary>
        ''' Relays the bound filter view model's header text unchanged, keeping the original sender.
        ''' </summary>
        Public Event UpdateHeaderText(sender As Object, text As String)

        Private Sub OnHeaderTextChanged(sender As Object, text As String)
            RaiseEvent UpdateHeaderText(sender, text)
        End Sub

        Public Event FocusedItemChanged(sender As Object, id As Guid)
        ''' <summary>
        ''' Stores the focused id, then refreshes new-task defaults and the meeting preset for the
        ''' current mode, and only then raises FocusedItemChanged. Listeners therefore already see
        ''' the updated task and meeting data.
        ''' </summary>
        Private Sub OnFocusedFilterContentChanged(sender As Object, contentId As Guid)
            SelectedFilterItemId = contentId
            SetTaskInfo(_filterListMode)
            SetMeetingPreset(_filterListMode)
            RaiseEvent FocusedItemChanged(sender, contentId)
        End Sub

        ' SPRINT VIEWMODEL
        Public ReadOnly Property SprintsViewModel As SolroTroSprintsViewModel
            Get
                Return _sprintViewModel
            End Get
        End Property

        ''' <summary>
        ''' Created on the first switch into Sprint mode; the projects, teams and employment view
        ''' models follow the same lazy pattern.
        ''' </summary>
        Private Sub InitializeSprintViewModel()
            If _sprintViewModel Is Nothing Then
                _sprintViewModel = _viewModelsFactory.GetSolrotroSprintsViewModel
                _sprintViewModel.AddListener(Me)
            End If
        End Sub

        ' CUSTOMER PROJECT VIEW MODEL
        Public ReadOnly Property CustomerProjectsViewModel As SolrotroCustomerProjectsViewModel
            Get
                Return _customerProjectsViewModel
            End Get
        End Property

        Private Sub InitializeCustomerProjectsViewModel()
            If _customerProjectsViewModel Is Nothing Then
                _customerProjectsViewModel = _viewModelsFactory.GetSolrotroCustomerProjectsViewModel
                _customerProjectsViewModel.AddListener(Me)
            End If
        End Sub

        ' TEAM VIEWMODEL
        Public ReadOnly Property TeamsViewModel As SolroTroTeamsViewModel
            Get
                Return _teamsViewModel
            End Get
        End Property

        Private Sub InitializeTeamsViewModel()
            If _teamsViewModel Is Nothing Then
                _teamsViewModel = _viewModelsFactory.GetSolrotroTeamsViewModel
                _teamsViewModel.AddListener(Me)
            End If
        End Sub

        ' EMPLOYMENT VIEWMODEL
        Public ReadOnly Property EmploymentViewModel As SolroTroEmploymentTasksViewModel
            Get
                Return _employmentViewModel
            End Get
        End Property

        Private Sub InitializeEmploymentViewModel()
            If _employmentViewModel Is Nothing Then
                _employmentViewModel = _viewModelsFactory.GetSolrotroEmploymentTasksViewModel
                _employmentViewModel.AddListener(Me)
            End If
        End Sub

        ' Boards (NOTES, DOCUMENTS,..)
        ' LÖSUNG 1 BINDE DIE VIEW ANSTATT DER VM, DADURCH MUSSEN SICH NUR DIE DIREKT BINDENDEN CONTROLS INVALIDIERN NICHT DAS GESAMTE VM
        Private Sub BindNewViewModel(mode As TaskSelectionListContents)
            ' Used by InitializeAsync only when the mode is already initialized, so the matching
            ' view model exists. A mode outside these four leaves the previous filter bound.
            Select Case mode
                Case TaskSelectionListContents.CustomerProject
                    BindFilterViewModel(_customerProjectsViewModel)
                Case TaskSelectionListContents.Sprint
                    BindFilterViewModel(_sprintViewModel)
                Case TaskSelectionListContents.Teams
                    BindFilterViewModel(_teamsViewModel)
                Case TaskSelectionListContents.Employment
                    BindFilterViewModel(_employmentViewModel)
            End Select
        End Sub


        ' Notes Viewmodel
        Public ReadOnly Property NotesViewModel As Notes.NotesViewModel
            Get
                Return _notesViewModel
            End Get
        End Property

        Public ReadOnly Property MeetingsViewModel As MeetingManagement.MeetingCenterViewModel
            Get
                Return _meetingsViewModel
            End Get
        End Property

        Public ReadOnly Property DocumentsViewModel As Documents.DocumentsViewModel
            Get
                Return _documentsViewModel
            End Get
        End Property

        Public ReadOnly Property TreeListViewModel As TreeLists.TreeListsViewModel
            Get
                Return _treeListViewModel
            End Get
        End Property

        Public ReadOnly Property MailsViewModel As StoredMailsViewModel
            Get
                Return _mailsViewModel
            End Get
        End Property

        ''' <summary>
        ''' Needs _taskBoardViewModel to be set already, which the constructor ensures by calling
        ''' InitializeTaskBoardViewModel first.
        ''' </summary>
        Private Sub InitializeTabViewModels(factory As ISolrotroViewModelsFactory)
            _notesViewModel = factory.GetNotesViewModel
            _notesViewModel.AddListener(Me)

            _meetingsViewModel = factory.GetMeetingsViewModel
            _meetingsViewModel.AddListener(Me)

            _documentsViewModel = factory.GetDocumentsViewModel
            _documentsViewModel.AddListener(Me)

            _taskBoardViewModel.AddListener(Me)

            _treeListViewModel = factory.GetTreeListViewModel
            _treeListViewModel.AddListener(Me)

            _mailsViewModel = factory.GetStoredMailsViewModel
            _mailsViewModel.AddListener(Me)
        End Sub

        ''' <summary>
        ''' Created on first access. The bookings view model calls the context lambda itself,
        ''' getting the selected team's id, or Nothing while teams are not initialized or no team is
        ''' selected.
        ''' </summary>
        Private ReadOnly Property TeamBookingsViewModel As TeamBookingsViewModel
            Get
                If _teamBookingsViewModel Is Nothing Then
                    _teamBookingsViewModel = _viewModelsFactory.GetTeamBookingsViewModel(
                        Function()
                            If _teamsInitialized AndAlso _teamsViewModel.IsTeamSelected Then
                                Return New TeamBookingsViewModel.TeamBookingContextData() With {
                                     .TeamId = _teamsViewModel.SelectedTeam.TeamUID
                                }
                            Else
                                Return Nothing
                            End If
                        End Function)
                    _teamBookingsViewModel.AddListener(Me)
                End If
                Return _teamBookingsViewModel
            End Get
        End Property
        ''' <summary>
        ''' Same lazy pattern as team bookings; the context carries both the selected project's id
        ''' and its customer's id, or Nothing when no project is selected.
        ''' </summary>
        Private ReadOnly Property ProjectBookingsViewModel As ProjectBookingsViewModel
            Get
                If _projectBookingsViewModel Is Nothing Then
                    _projectBookingsViewModel = _viewModelsFactory.GetProjectBookingsViewModel(
                        Function()
                            If _customerProjectsInitialized AndAlso _customerProjectsViewModel.IsProjectSelected Then
                                Return New ProjectBookingsViewModel.ProjectBookingContextData With {
                                     .ProjectId = _customerProjectsViewModel.SelectedProject.ProjectUID,
                                     .CustomerId = _customerProjectsViewModel.SelectedProject.CustomerUID
                                }
                            Else
                                Return Nothing
                            End If
                        End Function)
                    _projectBookingsViewModel.AddListener(Me)
                End If
                Return _projectBookingsViewModel
            End Get
        End Property

        ''' <summary>
        ''' Only CustomerProject and Teams have a bookings view model; every other mode gets
        ''' Nothing. Reading this property in one of those two modes creates the view model if
        ''' needed.
        ''' </summary>
        Public ReadOnly Property BookingsViewModel As Global.ViewModels.Cashbook.BookingsViewModelBase
            Get
                Select Case _filterListMode
                    Case TaskSelectionListContents.CustomerProject
                        Return ProjectBookingsViewModel
                    Case TaskSelectionListContents.Teams
                        Return TeamBookingsViewModel
                End Select
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property FilterListMode As TaskSelectionListContents
            Get
                Return _filterListMode
            End Get
        End Property

        ''' <summary>
        ''' Raised by InitializeAsync after the list view model is bound and before the last
        ''' selection is restored, so the UI can rebuild for the new mode.
        ''' </summary>
        Public Event InitializeUI(sender As Object)

        ''' <summary>
        ''' True only after InitializeViewModel has finished the first initialization of the current
        ''' mode; any mode outside the four known ones counts as not initialized.
        ''' </summary>
        Private ReadOnly Property ModeInitialized As Boolean
            Get
                Select Case _filterListMode
                    Case TaskSelectionListContents.CustomerProject
                        Return _customerProjectsInitialized
                    Case TaskSelectionListContents.Sprint
                        Return _sprintsInitialized
                    Case TaskSelectionListContents.Teams
                        Return _teamsInitialized
                    Case TaskSelectionListContents.Employment
                        Return _employmentsInitialized
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Load Users Options
        ''' </summary>
        ''' <param name="mode"></param>
        Private Sub SetOptions(mode As TaskSelectionListContents)
            ' Applies the user's saved default smart view and bucket set for the mode, each only
            ' when it has a value. InitializeAsync calls this after SelectLastSelection, so saved
            ' defaults override the selection remembered from earlier in the session.
            If _userOptions IsNot Nothing Then
                Select Case mode
                    Case TaskSelectionListContents.CustomerProject
                        If _userOptions.Project IsNot Nothing Then
                            If _userOptions.Project.DefaultSmartView.HasValue Then
                                _smartViewsViewModel.SetVisibleSmartView(_userOptions.Project.DefaultSmartView.Value)
                            End If
                            If _userOptions.Project.DefaultBucket.HasValue Then
                                _taskBoardViewModel.SelectedBucketSetId = _userOptions.Project.DefaultBucket.Value
                            End If
                        End If

                    Case TaskSelectionListContents.Sprint
                        If _userOptions.Sprint IsNot Nothing Then
                            If _userOptions.Sprint.DefaultSmartView.HasValue Then
                                _smartViewsViewModel.SetVisibleSmartView(_userOptions.Sprint.DefaultSmartView.Value)
                            End If
                            If _userOptions.Sprint.DefaultBucket.HasValue Then
                                _taskBoardViewModel.SelectedBucketSetId = _userOptions.Sprint.DefaultBucket.Value
                            End If
                        End If

                    Case TaskSelectionListContents.Teams
                        If _userOptions.Teams IsNot Nothing Then
                            If _userOptions.Teams.DefaultSmartView.HasValue Then
                                _smartViewsViewModel.SetVisibleSmartView(_userOptions.Teams.DefaultSmartView.Value)
                            End If
                            If _userOptions.Teams.DefaultBucket.HasValue Then
                                _taskBoardViewModel.SelectedBucketSetId = _userOptions.Teams.DefaultBucket.Value
                            End If
                        End If
                    Case TaskSelectionListContents.Employment
                        If _userOptions.Employment IsNot Nothing Then
                            If _userOptions.Employment.DefaultSmartView.HasValue Then
                                _smartViewsViewModel.SetVisibleSmartView(_userOptions.Employment.DefaultSmartView.Value)
                            End If
                            If _userOptions.Employment.DefaultBucket.HasValue Then
                                _taskBoardViewModel.SelectedBucketSetId = _userOptions.Employment.DefaultBucket.Value
                            End If
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Writes the defaults for the current mode only; the other three sections of the options
        ''' keep their stored values.
        ''' </summary>
        Public Sub SaveCurrentOptions()

            ' Only the active mode's defaults are overwritten, in a new section where the mode has
            ' none. If no smart view is selected, Nothing is stored, which clears that default.
            ' OnSaveChanges then hands the options to the auto-save base.
            Select Case _filterListMode
                Case TaskSelectionListContents.CustomerProject
                    _userOptions.Project = If(_userOptions.Project, New SolrotroUserOptions.ProjectOptions)
                    ' With no task board the null-conditional stores Nothing as the default
                    ' bucket.
                    _userOptions.Project.DefaultBucket = _taskBoardViewModel?.SelectedBucketSetId
                    _userOptions.Project.DefaultSmartView = _smartViewsViewModel.SmartView?.ViewUID

                Case TaskSelectionListContents.Sprint
                    _userOptions.Sprint = If(_userOptions.Sprint, New SolrotroUserOptions.SprintOptions)
                    _userOptions.Sprint.DefaultBucket = _taskBoardViewModel?.SelectedBucketSetId
                    _userOptions.Sprint.DefaultSmartView = _smartViewsViewModel.SmartView?.ViewUID

                Case TaskSelectionListContents.Teams
                    _userOptions.Teams = If(_userOptions.Teams, New SolrotroUserOptions.TeamOptions)
                    _userOptions.Teams.DefaultBucket = _taskBoardViewModel?.SelectedBucketSetId
                    _userOptions.Teams.DefaultSmartView = _smartViewsViewModel.SmartView?.ViewUID

                Case TaskSelectionListContents.Employment
                    _userOptions.Employment = If(_userOptions.Employment, New SolrotroUserOptions.EmploymentOptions)
                    _userOptions.Employment.DefaultBucket = _taskBoardViewModel?.SelectedBucketSetId
                    _userOptions.Employment.DefaultSmartView = _smartViewsViewModel.SmartView?.ViewUID
            End Select

            OnSaveChanges()

        End Sub

        ''' <summary>
        ''' The project, sprint and team ids are reset first, so switching modes does not carry the
        ''' previous mode's id into tasks created afterwards. Only the case matching the mode sets a
        ''' value.
        ''' </summary>
        Private Sub SetTaskInfo(mode As TaskSelectionListContents)
            With _taskBoardViewModel.NewTaskData
                .CustomerProjectUID = Nothing
                .SprintUID = Nothing
                .TeamUID = Nothing
                Select Case mode
                    Case TaskSelectionListContents.CustomerProject
                        ' Projects and sprints use null-conditional access, so an uncreated view
                        ' model gives Nothing.
                        _taskBoardViewModel.NewTaskData.CustomerProjectUID = _customerProjectsViewModel?.SelectedContentId
                    Case TaskSelectionListContents.Sprint
                        _taskBoardViewModel.NewTaskData.SprintUID = _sprintViewModel?.SelectedContentId
                    Case TaskSelectionListContents.Teams
                        _taskBoardViewModel.NewTaskData.TeamUID = _teamsViewModel.SelectedContentId
                    Case TaskSelectionListContents.Employment
                        ' In Employment mode the viewed employment becomes both creator and editor
                        ' of new tasks.
                        _taskBoardViewModel.NewTaskData.CreatorEmploymentUID = _employmentViewModel.Employment.EmploymentUID
                        _taskBoardViewModel.NewTaskData.EditorUID = _employmentViewModel.Employment.EmploymentUID
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Only CustomerProject and Sprint set a preset; in Teams and Employment mode the meetings
        ''' view model keeps whatever preset it had.
        ''' </summary>
        Private Sub SetMeetingPreset(mode As TaskSelectionListContents)
            Select Case mode
                Case TaskSelectionListContents.CustomerProject
                    _meetingsViewModel.MeetingPreset = GetCustomerProjectMeetingPreset()
                Case TaskSelectionListContents.Sprint
                    _meetingsViewModel.MeetingPreset = GetSprintMeetingPreset()
            End Select
        End Sub

        ' LAST SELECTION

        ''' <summary>
        ''' For every Mode, the last selection is saved and will be selected after loading
        ''' </summary>
        Private _lastSelections As New Dictionary(Of TaskSelectionListContents, Guid)
        ''' <summary>
        ''' Remembered smart view per mode, filled by SetLastSelection and read by
        ''' SelectLastSelection.
        ''' </summary>
        Private _lastSelectionsSmartViews As New Dictionary(Of TaskSelectionListContents, Guid)

        ''' <summary>
        ''' Remembered bucket set per mode, handled the same way as the smart views.
        ''' </summary>
        Private _lastSelectionsBuckets As New Dictionary(Of TaskSelectionListContents, Guid)

        ''' <summary>
        ''' InitializeAsync calls this with the previous mode before it binds the new filter view
        ''' model, so _activeFilterViewModel still belongs to that previous mode here. Nothing is
        ''' stored unless that view model has a selected content id. On the first call no filter is
        ''' bound, so nothing is stored.
        ''' </summary>
        Private Sub SetLastSelection(mode As TaskSelectionListContents)
            Dim selectedId = _activeFilterViewModel?.SelectedContentId
            Dim itemId = If(selectedId.HasValue, selectedId, Nothing)

            If itemId.HasValue Then
                If _lastSelections.ContainsKey(mode) Then
                    _lastSelections(mode) = itemId.Value
                Else
                    _lastSelections.Add(mode, itemId.Value)
                End If

                ' SAVE SELECTED SMARTVIEW
                If _smartViewsViewModel.SmartView IsNot Nothing Then
                    If _lastSelectionsSmartViews.ContainsKey(mode) Then
                        _lastSelectionsSmartViews(mode) = _smartViewsViewModel.SmartView.ViewUID
                    Else
                        _lastSelectionsSmartViews.Add(mode, _smartViewsViewModel.SmartView.ViewUID)
                    End If
                End If


                ' SAVE SELECTED BUCKETS
                If _lastSelectionsBuckets.ContainsKey(mode) Then
                    ' The bucket set id is stored whenever the content id is, overwriting any
                    ' earlier value for the mode.
                    _lastSelectionsBuckets(mode) = _taskBoardViewModel.SelectedBucketSetId
                Else
                    _lastSelectionsBuckets.Add(mode, _taskBoardViewModel.SelectedBucketSetId)

                End If

            End If
        End Sub

        ''' <summary>
        ''' Restores the smart view, then the bucket set, then the selected content. Smart view and
        ''' bucket ids that no longer appear in the current lists are skipped. A bound filter view
        ''' model is required, which InitializeAsync guarantees by binding before calling this.
        ''' </summary>
        Private Sub SelectLastSelection(mode As TaskSelectionListContents)
            Dim id As Guid

            ' Select LastSmartView
            If _lastSelectionsSmartViews.TryGetValue(mode, id) Then
                ' The smart view selection handler is detached during InitializeAsync, so this
                ' assignment does not start a reload.
                Dim smartView = _smartViewsViewModel.SmartViews.FirstOrDefault(Function(s) s.ViewUID = id)
                If smartView IsNot Nothing Then
                    _smartViewsViewModel.SmartView = smartView
                End If
            End If

            ' SELECT LAST VISIBLE BUCKET
            If _lastSelectionsBuckets.TryGetValue(mode, id) Then
                Dim bucket = _taskBoardViewModel.BucketSets.FirstOrDefault(Function(s) s.BucketSetUID = id)
                If bucket IsNot Nothing Then
                    _taskBoardViewModel.SelectedBucketSet = bucket
                End If
            End If

            ' The content id is passed on without checking that the list still contains it;
            ' handling an unknown id is left to the filter view model.
            If _lastSelections.TryGetValue(mode, id) Then
                ' SET SELECTED CONTENT
                _activeFilterViewModel.SetSelectedContent(id)
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty preset when no project is selected. Otherwise the meeting starts at the
        ''' current hour with minutes cut off and lasts two hours; for example, at 14:37 it runs
        ''' from 14:00 to 16:00. Participants come from the projects view model.
        ''' </summary>
        Public Function GetCustomerProjectMeetingPreset() As QuickMeetingPreset
            If _customerProjectsViewModel Is Nothing OrElse Not _customerProjectsViewModel.IsProjectSelected Then
                Return New QuickMeetingPreset
            End If

            Dim project = _customerProjectsViewModel.SelectedProject
            Dim ret As New QuickMeetingPreset() With {
                .CustomerAddressUID = project.CustomerAddressUID,
                .CustomerProjectUID = project.ProjectUID,
                .CustomerUID = project.CustomerUID,
                .Participants = _customerProjectsViewModel.GetParticipantEmploymentIDs
            }

            ret.StartDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, Date.Now.Hour, 0, 0)
            ret.EndDate = ret.StartDate.AddHours(2)

            ret.Titel = $"Meeting: {project.Name}"
            Return ret

        End Function

        ''' <summary>
        ''' Same timing rule as the project preset. Participants are the sprint members' employment
        ''' ids with duplicates removed, and business, department and sprint come from the selected
        ''' sprint.
        ''' </summary>
        Public Function GetSprintMeetingPreset() As QuickMeetingPreset
            If _sprintViewModel Is Nothing OrElse Not _sprintViewModel.IsSprintSelected Then
                Return New QuickMeetingPreset
            End If

            Dim sprint = _sprintViewModel.SelectedSprint
            Dim ret As New QuickMeetingPreset() With {
                .BusinessUID = sprint.BusinessUID,
                .DepartmentUID = sprint.DepartmentUID,
                .Participants = _sprintViewModel.Participants.Select(Function(s) s.EmploymentUID).Distinct
            }
            ret.SprintUID = sprint.SprintUID
            ret.StartDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, Date.Now.Hour, 0, 0)
            ret.EndDate = ret.StartDate.AddHours(2)

            ret.Titel = $"Meeting {sprint.Name}"
            Return ret

        End Function
        ''' <summary>
        ''' Same timing rule; participants are taken directly from the team's employment ids, and
        ''' only the business is set.
        ''' </summary>
        Public Function GetTeamMeetingPreset() As QuickMeetingPreset
            If _teamsViewModel Is Nothing OrElse Not _teamsViewModel.IsTeamSelected Then
                Return New QuickMeetingPreset
            End If

            Dim team = _teamsViewModel.SelectedTeam
            Dim ret As New QuickMeetingPreset() With {
                .BusinessUID = team.BusinessUID,
                .Participants = team.EmploymentIds
            }

            ret.StartDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, Date.Now.Hour, 0, 0)
            ret.EndDate = ret.StartDate.AddHours(2)

            ret.Titel = $"Meeting {team?.Name}"
            Return ret

        End Function

        ' GLOBAL EVENTS
        Private Async Sub OnSmartViewChanged(sender As Object, smartView As SmartView)
            ' Skipped while ReloadAll suppresses event-driven reloads; ReloadAll reloads once
            ' itself at the end.
            If Not _disableReloadFromEvents Then
                ' Timing: Await to prevent several reloads
                Await ReloadTasks(smartView, False)
            End If

        End Sub

        Private _disableReloadFromEvents As Boolean
        ''' <summary>
        ''' Used by InitializeAsync for the first load after a mode switch; later refreshes go
        ''' through ReloadTasks. With no filter bound, tasks are loaded without a mode or item ids.
        ''' Summaries are refreshed afterwards for the sprint calendar.
        ''' </summary>
        Private Async Function LoadTasksAsync(smartview As Models.TaskManagement.SmartView) As Task

            If _activeFilterViewModel Is Nothing Then
                ' customer projects
                Await _taskBoardViewModel.Tasks.LoadTasksAsync(smartview, Nothing, Nothing)
            Else
                Await _taskBoardViewModel.Tasks.LoadTasksAsync(smartview, _filterListMode, _activeFilterViewModel.GetItemIds)
            End If

            ' summaries for sprint calendar
            _taskBoardViewModel.TrySetTaskSummaries()

        End Function


        ''' <summary>
        ''' Calls that arrive while a reload is running return at once and are not queued. With
        ''' fromCache the smart view and filter are not used and the task list reloads itself.
        ''' Finally clears the flag even when the load throws, and the exception still reaches the
        ''' caller.
        ''' </summary>
        Public Async Function ReloadTasks(Optional smartView As Models.TaskManagement.SmartView = Nothing, Optional fromCache As Boolean = False) As Task
            If Not _isReloading Then
                Try
                    _isReloading = True
                    If fromCache Then
                        Await _taskBoardViewModel.Tasks.ReloadTasksAsync(True, True)
                        Debugger.Log(0, Debugger.DefaultCategory, "Reloading Tasks from Cache")
                    Else
                        Debugger.Log(0, Debugger.DefaultCategory, "Reloading Tasks from Cache")
                        If _activeFilterViewModel Is Nothing Then
                            ' customer projects
                            Await _taskBoardViewModel.Tasks.ReloadTasksAsync(smartView, Nothing, Nothing)

                        Else
                            Await _taskBoardViewModel.Tasks.ReloadTasksAsync(smartView, _filterListMode, _activeFilterViewModel.GetItemIds)
                        End If
                    End If

                    _taskBoardViewModel.TrySetTaskSummaries()
                Finally
                    _isReloading = False
                End Try
            End If
        End Function
        ''' <summary>
        ''' Reloads with the smart view that is currently selected, since the filter event does not
        ''' carry one.
        ''' </summary>
        Private Async Sub OnFilterChanged(sender As Object)
            ' Timing: Await to prevent several reloads
            If Not _disableReloadFromEvents Then
                Await ReloadTasks(_smartViewsViewModel.SmartView)
            End If
        End Sub

        ''' <summary>
        ''' The link id is stored first so SetTabVisible sees it. The task reload from cache can be
        ''' suppressed, but tab data for the new link is always loaded afterwards.
        ''' </summary>
        Private Async Sub OnLinkChanged(sender As Object, linkId As Guid)
            Me.LinkId = linkId
            If Not _disableReloadFromEvents Then
                Await ReloadTasks(Nothing, True)
            End If
            Await LoadLinksAsync(linkId)
        End Sub

        ' MODE HANDLING

        ' get data for selection lists (customerprojects, teams, sprints)
        ' no details will be loaded here
        Private Async Function InitializeViewModel(mode As TaskSelectionListContents, Optional reload As Boolean = True) As Task
            ' On a mode's first use this creates the view model, binds it, awaits its
            ' initialization and only then sets the flag. A failure therefore leaves the mode
            ' uninitialized, and the next InitializeAsync tries again. Exceptions are reported and
            ' not rethrown. BusyOperations is raised and lowered in pairs.
            Try
                BusyOperations += 1
                Select Case mode
                    Case TaskSelectionListContents.CustomerProject
                        If Not _customerProjectsInitialized Then
                            InitializeCustomerProjectsViewModel()
                            BindFilterViewModel(_customerProjectsViewModel)
                            Await _customerProjectsViewModel.InitializeAsync
                            _customerProjectsInitialized = True
                        Else
                            BindFilterViewModel(_customerProjectsViewModel)
                            ' Once initialized, the reload flag controls whether the project list
                            ' is fetched again.
                            If reload Then Await _customerProjectsViewModel.LoadProjectsAsync()
                        End If

                    Case TaskSelectionListContents.Sprint
                        If Not _sprintsInitialized Then
                            InitializeSprintViewModel()
                            BindFilterViewModel(_sprintViewModel)
                            Await _sprintViewModel.InitializeAsync
                            _sprintsInitialized = True
                        Else
                            BindFilterViewModel(_sprintViewModel)
                            If reload Then Await _sprintViewModel.LoadSprintsAsync()
                        End If
                    Case TaskSelectionListContents.Teams
                        If Not _teamsInitialized Then
                            InitializeTeamsViewModel()
                            BindFilterViewModel(_teamsViewModel)
                            Await _teamsViewModel.InitializeAsync
                            _teamsInitialized = True
                        Else
                            BindFilterViewModel(_teamsViewModel)
                            ' Teams and Employment reload by running InitializeAsync again, while
                            ' projects and sprints have dedicated load methods.
                            If reload Then Await _teamsViewModel.InitializeAsync
                        End If
                    Case TaskSelectionListContents.Employment
                        If Not _employmentsInitialized Then
                            InitializeEmploymentViewModel()
                            BindFilterViewModel(_employmentViewModel)
                            Await _employmentViewModel.InitializeAsync
                            _employmentsInitialized = True
                        Else
                            BindFilterViewModel(_employmentViewModel)
                            If reload Then Await _employmentViewModel.InitializeAsync
                        End If
                End Select
            Catch ex As Exception
                ' The localized message and the handler are both optional; without services the
                ' exception is swallowed.
                _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService?.ErrorLoadingMetadata, ex, NameOf(InitializeViewModel))
            Finally
                BusyOperations -= 1

            End Try
        End Function

        ''' <summary>
        ''' Tabs the UI has shown; SetTabVisible adds entries, and Contains checks are not affected
        ''' if the same tab is added more than once.
        ''' </summary>
        Private _visibleTabs As New List(Of TaskBoardTabs)

        ' For Mails and Documents, switch the currentLinkId
        Private Async Function LoadLinksAsync(linkId As Guid) As Task

            ' Walks the bound filter view model's map from tab to integer link type. Only tabs
            ' that the filter offers and that have been made visible are loaded, one after
            ' another. The meetings tab loads full data the first time and only meetings after
            ' that.
            For Each tab As KeyValuePair(Of TaskBoardTabs, Integer) In _activeFilterViewModel.AvailableTabLinks
                If _visibleTabs.Contains(tab.Key) Then
                    Select Case tab.Key
                        Case TaskBoardTabs.Documents
                            Await _documentsViewModel.LoadDocumentsAsync(tab.Value, linkId)
                        Case TaskBoardTabs.Meetings
                            If Not _meetingsInitialized Then
                                Await _meetingsViewModel.LoadDataAsync(tab.Value, linkId)
                                _meetingsInitialized = True
                            Else
                                Await _meetingsViewModel.LoadMeetingsAsync(tab.Value, linkId)
                            End If
                        Case TaskBoardTabs.Notes
                            Await _notesViewModel.LoadNotesAsync(tab.Value, linkId)
                        Case TaskBoardTabs.TreeList
                            Await _treeListViewModel.LoadListsAsync(tab.Value, linkId)
                        Case TaskBoardTabs.Bookings
                            ' Bookings take only the link id; the link type from the map is not
                            ' used.
                            Await LoadLinkedBookings(linkId)
                        Case TaskBoardTabs.Mails
                            Await _mailsViewModel.LoadDataAsync(tab.Value, linkId)
                    End Select
                End If
            Next
        End Function

        ''' <summary>
        ''' Records the tab as visible and, when there is a link and the bound filter offers this
        ''' tab, loads it at once. The integer link type is cast to each tab's own enum. AndAlso
        ''' keeps the filter view model from being read while LinkId is Guid.Empty.
        ''' </summary>
        Public Async Function SetTabVisible(tab As TaskBoardTabs) As Task
            _visibleTabs.Add(tab)
            Dim linkType As Integer

            If LinkId <> Guid.Empty AndAlso _activeFilterViewModel.AvailableTabLinks.TryGetValue(tab, linkType) Then
                ' if _activefiltervm does not contain a entry for a tab, the filtervm won't load data for this type
                ' in such case a user might have switched the to other tab to load data, therefore this tab should load directly
                Select Case tab
                    Case TaskBoardTabs.Notes
                        Await _notesViewModel.LoadNotesAsync(CType(linkType, HumanResourcesEnums.NotizenLinkTypen), LinkId)
                    Case TaskBoardTabs.Meetings
                        If Not _meetingsInitialized Then
                            Await _meetingsViewModel.LoadDataAsync(CType(linkType, ViewModels.MeetingManagement.MeetingLinkTyps), LinkId)
                            _meetingsInitialized = True
                        Else
                            Await _meetingsViewModel.LoadMeetingsAsync(CType(linkType, ViewModels.MeetingManagement.MeetingLinkTyps), LinkId)
                        End If

                    Case TaskBoardTabs.TreeList
                        Await _treeListViewModel.LoadListsAsync(CType(linkType, HumanResourcesEnums.TreeListLinkTyp), LinkId)
                    Case TaskBoardTabs.Bookings
                        Await LoadLinkedBookings(LinkId)
                    Case TaskBoardTabs.Documents
                        Await _documentsViewModel.LoadDocumentsAsync(CType(linkType, HumanResourcesEnums.AnhangLinkTypen), LinkId)
                    Case TaskBoardTabs.Mails
                        Await _mailsViewModel.LoadDataAsync(CType(linkType, HumanResourcesEnums.MailLinkTypen), LinkId)

                End Select
            End If
        End Function

        Private Async Function LoadLinkedBookings(id As Guid) As Task
            ' The mode is read before the load, so a mode switch while it runs doesn't mark the new
            ' mode's bookings view model as loaded.
            Dim mode = _filterListMode
            ' Booking metadata is loaded once per mode; the set records modes already done.
            If Not _bookingMetaDataLoaded.Contains(mode) Then
                Await BookingsViewModel.LoadMetadataAsync
                _bookingMetaDataLoaded.Add(mode)
            End If

            ' The bookings themselves are loaded on every call, by the view model that matches the
            ' current mode.
            Select Case _filterListMode
                Case TaskSelectionListContents.CustomerProject
                    Await ProjectBookingsViewModel.LoadProjectBookings(id)
                Case TaskSelectionListContents.Teams
                    Await TeamBookingsViewModel.LoadTeamBookings(id)
            End Select
        End Function

        ''' <summary>
        ''' Modes whose bookings metadata has been loaded; entries are never removed, so it is
        ''' loaded at most once per mode for the lifetime of this object.
        ''' </summary>
        Private _bookingMetaDataLoaded As New HashSet(Of TaskSelectionListContents)

        ' CUSTOMER PROJECTS VM
        Private _customerProjectsInitialized As Boolean
        Private _teamsInitialized As Boolean
        Private _employmentsInitialized As Boolean
        Private _sprintsInitialized As Boolean
        Private _notesViewModel As Notes.NotesViewModel
        Private _meetingsViewModel As MeetingManagement.MeetingCenterViewModel

        Private _documentsViewModel As Documents.DocumentsViewModel

        Private _taskBoardViewModel As TaskBoardViewModel
        Private _sprintViewModel As SolroTroSprintsViewModel
        Private _customerProjectsViewModel As SolrotroCustomerProjectsViewModel
        Private _teamsViewModel As SolroTroTeamsViewModel
        Private _employmentViewModel As SolroTroEmploymentTasksViewModel

        Private _treeListViewModel As TreeLists.TreeListsViewModel

        Private _mailsViewModel As StoredMailsViewModel

        Private _smartViewsViewModel As SelectSmartViewViewModel

        ''' <summary>
        ''' Decides between a full LoadDataAsync and LoadMeetingsAsync; it is shared by
        ''' LoadLinksAsync and SetTabVisible.
        ''' </summary>
        Private _meetingsInitialized As Boolean
        ' FILTER  / MODE MANAGEMENT
        Private _activeFilterViewModel As ITaskFilterViewModel


        Private _teamBookingsViewModel As TeamBookingsViewModel
        Private _projectBookingsViewModel As ProjectBookingsViewModel

        ''' <summary>
        ''' Current list mode. InitializeAsync sets it before any await, so ModeInitialized,
        ''' GetSummaryInterval and BookingsViewModel read the new mode throughout a switch.
        ''' </summary>
        Private _filterListMode As TaskSelectionListContents

        ' FILTER MANAGMENT (LIST MODE AND LIST SELECTION)
        ' Wird beim Umschalten aufgerufen um die önverbundenen Listen (Sprints, Teams, ..) zu initialisieren

        ' StartLoadingHandling

        Private _prevMode As TaskSelectionListContents
        ''' <summary>
        ''' Main entry for entering or switching a mode; the steps below run in a fixed order, and
        ''' each depends on the ones before it. Loading notices wrap the whole run, and exceptions
        ''' are reported, not rethrown.
        ''' </summary>
        Public Async Function InitializeAsync(mode As TaskSelectionListContents, Optional reload As Boolean = True, Optional updateUI As Boolean = True) As Task
            Try
                BusyOperations += 1
                _services?.GetLoadingNotificationService?.StartLoading(Me, _services?.GetLocalizationService?.ReportProgressLoadingTasks())

                Dim localization = _services?.GetLocalizationService

                ' The smart view handler stays detached until tasks are loaded, so restoring
                ' selections and applying defaults cannot start reloads of their own.
                RemoveHandler _smartViewsViewModel.SmartViewChanged, AddressOf OnSmartViewChanged
                ' Set before SetLastSelection, which receives the previous mode explicitly.
                _filterListMode = mode

                ' store lastselection
                SetLastSelection(_prevMode)

                ' The next call will store its selections under this mode.
                _prevMode = mode
                ' IF ANY DATA MISSING -> LOAD
                If Not ModeInitialized Then
                    _services?.GetLoadingNotificationService?.ReportProgress(Me, localization?.LoadingSmartViews())

                    ' Smart views, then task board metadata, then the list view model;
                    ' InitializeViewModel also binds the filter.
                    Await _smartViewsViewModel.LoadSmartViewsAsync(mode, False)

                    _services?.GetLoadingNotificationService?.ReportProgress(Me, localization?.LoadingLinks())
                    Await _taskBoardViewModel.LoadMetadataAsync()
                    Await InitializeViewModel(mode, reload)

                Else
                    ' Already initialized: only the displayed smart views change and the existing
                    ' filter view model is rebound, with no data loaded.
                    _smartViewsViewModel.SetDisplaySmartViews(mode)
                    ' Get FilterVM
                    BindNewViewModel(mode)
                End If


                ' Set last selected tasks (this handling is bound to the generic VM (one VM for UI handling))
                RaiseEvent InitializeUI(Me)


                ' Runs after InitializeUI so the UI is ready for the restored selections.
                SelectLastSelection(mode)

                ' LOAD PRESETS FOR SMARTVIEWS AND BUCKETS
                SetOptions(mode)

                ' Set basic Task Info
                SetTaskInfo(mode)

                ' Together with SetTaskInfo this presets new tasks and meetings for the content
                ' selected after restoring.
                SetMeetingPreset(_filterListMode)

                ' TASKS ADDITIONAL INFO
                _services?.GetLoadingNotificationService?.ReportProgress(Me, localization?.LoadingTasks)

                ' Tasks load once, with the smart view as selected after restoring and applying
                ' defaults.
                Await LoadTasksAsync(_smartViewsViewModel.SmartView)

                ' ADD LISTENER TO SMARTVIEW SELECTION CHANGES
                AddHandler _smartViewsViewModel.SmartViewChanged, AddressOf OnSmartViewChanged

                ' Clears the progress text once loading is done.
                OnReportProgress(String.Empty)
            Catch ex As Exception
                _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService?.ErrorLoadingData, ex, NameOf(InitializeAsync))
            Finally
                BusyOperations -= 1
                _services?.GetLoadingNotificationService?.EndLoading(Me)
            End Try
        End Function

        ''' <summary>
        ''' Reloads the project or sprint list and then the tasks. Teams and Employment skip the
        ''' list reload, but their tasks are still reloaded.
        ''' </summary>
        Public Async Function ReloadAll() As Task
            ' Event-driven reloads are suppressed while the lists reload, so tasks are reloaded
            ' once at the end. Finally clears the flag again on every way out, a failed list
            ' reload included.
            _disableReloadFromEvents = True
            Try
                Select Case _filterListMode
                    Case TaskSelectionListContents.CustomerProject
                        If _customerProjectsInitialized Then
                            Await _customerProjectsViewModel?.LoadProjectsAsync
                        Else
                            ' Leaving early runs Finally and skips the task reload entirely, so
                            ' nothing is reloaded before the mode is initialized.
                            Exit Function
                        End If
                    Case TaskSelectionListContents.Sprint
                        If _sprintsInitialized Then
                            Await _sprintViewModel?.ReloadSprintsAsync
                        Else
                            Exit Function
                        End If
                End Select
            Finally
                _disableReloadFromEvents = False
            End Try
            Await ReloadTasks(SmartViewsViewModel.SmartView, False)
        End Function

        ''' <summary>
        ''' Only CustomerProject and Sprint put the selected content id into the new task info;
        ''' other modes pass it empty. The board's DuplicateTaskAsync creates the task, as a subtask
        ''' when subTask is True.
        ''' </summary>
        Public Async Function CreateTask(Optional subTask As Boolean = False) As Task
            Dim t As New NewTaskInfo
            With t
                Select Case _filterListMode
                    Case TaskSelectionListContents.CustomerProject
                        .CustomerProjectUID = _activeFilterViewModel.SelectedContentId
                    Case TaskSelectionListContents.Sprint
                        .SprintUID = _activeFilterViewModel.SelectedContentId
                End Select
            End With
            Await _taskBoardViewModel.DuplicateTaskAsync(t, subTask)
        End Function

    End Class
End Namespace
