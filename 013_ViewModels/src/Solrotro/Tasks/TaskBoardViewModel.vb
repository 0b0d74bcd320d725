' Holds the state of a task board: the board's tasks, grouped into buckets by a selected bucket
' set, plus filter collections, a selected task and a detail editor for it, and commands that edit
' the selected task. The constructor stores the required repository and the optional service and
' command factories, creates the child view models, and pre-fills new-task data with the current
' user's employment id. Selecting a task loads its detail and linked posts, with a flag set that
' keeps the detail editor's change events from feeding back into the board meanwhile. Each change
' to a filter collection, the Filter flag or LoadDummys goes through OnUpdateTasks(True). Each
' edit command changes the detail entity, marks it changed in the repository, saves, updates the
' board and refreshes the detail editor, in that order.
Imports ViewModels.Posts
Imports ViewModels.TaskManagement
Imports ViewModels.TaskManagement.Summaries
Imports Models.Common
Imports Models.Feeds
Imports Models.ScrumBuckets
Imports Models.Tasks
Imports Models.TaskManagement
Imports Models.Solrotro.Tasks
Imports ViewModels.Services
Imports Models.Solrotro
Imports TaskData = Models.TaskManagement.TaskData
Imports Employment = Models.Feeds.Employment

Namespace Solrotro.Tasks
    Partial Public Class TaskBoardViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Detail editor for the selected task, created once in the constructor; its TaskChanged
        ''' event is routed to TaskDetailChanged.
        ''' </summary>
        Private _taskViewModel As FlatTaskViewModel
        Private _Posts As PostConversationViewModel
        Private _Summaries As TaskSummariesViewModel
        Private _repository As ISolrotroUnitOfWork
        Private _services As IServicesFactory
        Private _commands As ISolrotroCommandFactory
        ''' <summary>
        ''' Maps a bucket set UID to the UIDs of the buckets belonging to that set. SetBuckets and
        ''' StateContainedInCurrentBucketSet call TryGetValue on it once a set is selected, so it
        ''' must be assigned before that.
        ''' </summary>
        Private _bucketAssignments As Dictionary(Of Guid, HashSet(Of Guid))
        ''' <summary>
        ''' Every bucket known to the board; _buckets holds the subset for the selected set.
        ''' </summary>
        Private _allBuckets As IList(Of Bucket)
        Private _buckets As IList(Of Bucket)
        ''' <summary>
        ''' Starts as an empty array, so BucketSets is never Nothing before sets are loaded and
        ''' HasBucketSets starts as False.
        ''' </summary>
        Private _bucketSets As IList(Of BucketSet) = New BucketSet() {}
        Private _selectedBucketSet As BucketSet
        ''' <summary>
        ''' The constructor fills in creator and editor with the current user's employment id.
        ''' </summary>
        Private _newTaskData As NewTaskData = New NewTaskData()
        Private _archivedStates As New List(Of State)
        Private _allMarker As New List(Of NameValuePair(Of HumanResourcesEnums.TaskMarkierungen))
        Private _allPriorities As New List(Of NameValuePair(Of HumanResourcesEnums.TaskPrioritäten))
        Private _allContexts As New List(Of TaskContext)
        ''' <summary>
        ''' Defaults to True; changing it through LoadDummys triggers OnUpdateTasks(True).
        ''' </summary>
        Private _loadDummys As Boolean = True
        Private _selectedTask As BoardTask
        Private _detailTask As TaskData
        Private _filter As Boolean = True

        Public ReadOnly Property TaskViewModel As FlatTaskViewModel
            Get
                Return _taskViewModel
            End Get
        End Property

        Public ReadOnly Property Posts As PostConversationViewModel
            Get
                Return _Posts
            End Get
        End Property

        Public ReadOnly Property Summaries As TaskSummariesViewModel
            Get
                Return _Summaries
            End Get
        End Property

        ''' <summary>
        ''' Only repository is checked with ArgumentNull. Services and commands may be Nothing, and
        ''' every later use goes through ?., so a missing factory turns the matching feature off
        ''' rather than throwing. The dispatcher and filter delegate are stored before the child
        ''' view models are created.
        ''' </summary>
        Public Sub New(repository As ISolrotroUnitOfWork, viewmodelsFactory As ISolrotroViewModelsFactory, getFilter As Func(Of Func(Of BoardTask, Boolean)), dispatcher As IDispatcher, Optional services As IServicesFactory = Nothing, Optional commands As ISolrotroCommandFactory = Nothing, Optional getSummaryInterval As Func(Of DateSpan) = Nothing)
            _repository = Me.ArgumentNull(repository, Nothing, ".ctor")
            _services = services
            _commands = commands
            _dispatcher = dispatcher
            _getFilter = getFilter
            ' Any Nothing in the chain (no services, no environment provider, no id) yields
            ' Guid.Empty.
            Dim employmentId As Guid = If(_services?.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty)
            _newTaskData.CreatorEmploymentUID = employmentId
            _newTaskData.EditorUID = employmentId
            _taskViewModel = viewmodelsFactory.GetFlatTaskEditViewModel(False, Nothing)
            ' Registers this instance with the detail editor and subscribes to TaskChanged once;
            ' TaskDetailChanged decides how the board reacts.
            _taskViewModel.AddListener(Me)
            AddHandler _taskViewModel.TaskChanged, AddressOf TaskDetailChanged
            _Posts = viewmodelsFactory.GetPostsConversationViewModel()
            _Summaries = viewmodelsFactory.GetTaskSummariesViewModel(getSummaryInterval)
            LoadEnums()
            CreateTasksStorage()
        End Sub

        Private Sub LoadEnums()
            ' The display name comes from the enum names service and is Nothing when the services
            ' factory or that service is absent.
            _allMarker = NameValuePair(Of HumanResourcesEnums.TaskMarkierungen).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s))
            ' Priorities are sorted by value, highest first; for example values 0, 1 and 2 are
            ' listed as 2, 1, 0.
            _allPriorities = NameValuePair(Of HumanResourcesEnums.TaskPrioritäten).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s)).OrderByDescending(Function(s) s.Value).ToList
        End Sub

        Public Property Buckets As IList(Of Bucket)
            Get
                Return _buckets
            End Get
            Private Set
                ' Assigning the same list reference raises no PropertyChanged.
                If Not Equals(_buckets, value) Then
                    _buckets = value
                    OnPropertyChanged(NameOf(Buckets))
                End If
            End Set
        End Property

        Public ReadOnly Property BucketSets As IList(Of BucketSet)
            Get
                Return _bucketSets
            End Get
        End Property

        Public ReadOnly Property HasBucketSets As Boolean
            Get
                ' False both for Nothing and for an empty list.
                Return _bucketSets IsNot Nothing AndAlso _bucketSets.Count > 0
            End Get
        End Property

        Public Property SelectedBucketSet As BucketSet
            Get
                Return _selectedBucketSet
            End Get
            Set
                ' SelectedBucketSetId is derived from this field, so both names are notified. The
                ' visible buckets are recomputed first, and tasks are reloaded only while the
                ' board is currently using buckets.
                If Not Equals(_selectedBucketSet, value) Then
                    _selectedBucketSet = value
                    OnPropertyChanged(NameOf(SelectedBucketSet))
                    OnPropertyChanged(NameOf(SelectedBucketSetId))
                    SetBuckets()
                    If Tasks.CurrentlyUsingBuckets Then
                        Tasks.TryReloadTasksAsync(True, True)
                    End If
                End If
            End Set
        End Property

        Public Property SelectedBucketSetId As Guid
            Get
                ' Guid.Empty when no set is selected.
                Return If(_selectedBucketSet?.BucketSetUID, Guid.Empty)
            End Get
            Set
                ' An id that matches no set, or a Nothing _bucketSets, selects Nothing, which
                ' empties Buckets. Assigning Guid.Empty while nothing is selected does nothing.
                If Me.SelectedBucketSetId <> value Then
                    SelectedBucketSet = _bucketSets?.FirstOrDefault(Function(s) s.BucketSetUID = value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Buckets becomes an empty array when no set is selected, no buckets are loaded, or the
        ''' set has no entry in _bucketAssignments. For example, with _allBuckets A, B, C and the
        ''' set's entry {C, A}, Buckets becomes [A, C].
        ''' </summary>
        Private Sub SetBuckets()
            Dim bucketTasks As HashSet(Of Guid) = Nothing

            If _selectedBucketSet Is Nothing OrElse _allBuckets Is Nothing OrElse Not _bucketAssignments.TryGetValue(_selectedBucketSet.BucketSetUID, bucketTasks) Then
                Buckets = {}
                Return
            End If

            ' Only buckets whose BucketUID is assigned to the selected set are kept, in the order of
            ' _allBuckets.
            Buckets = _allBuckets.Where(Function(b) bucketTasks.Contains(b.BucketUID)).ToList()
        End Sub

        Public ReadOnly Property NewTaskData As NewTaskData
            Get
                Return _newTaskData
            End Get
        End Property

        ''' <summary>
        ''' The setter stores a copy made by ToList. Passing a Nothing sequence therefore throws
        ''' ArgumentNullException, and a sequence other than the stored copy always counts as a
        ''' change.
        ''' </summary>
        Public Property ArchivedStates As IEnumerable(Of State)
            Get
                Return _archivedStates
            End Get
            Set
                If Not Equals(_archivedStates, value) Then
                    _archivedStates = value.ToList()
                    OnPropertyChanged(NameOf(ArchivedStates))
                End If

            End Set
        End Property

        Public Property AllMarker As List(Of NameValuePair(Of HumanResourcesEnums.TaskMarkierungen))
            Get
                Return _allMarker
            End Get
            Set
                If Not Equals(_allMarker, value) Then
                    _allMarker = value
                    OnPropertyChanged(NameOf(AllMarker))
                End If
            End Set
        End Property

        Public Property AllPriorities As List(Of NameValuePair(Of HumanResourcesEnums.TaskPrioritäten))
            Get
                Return _allPriorities
            End Get
            Set
                If Not Equals(_allPriorities, value) Then
                    _allPriorities = value
                    OnPropertyChanged(NameOf(AllPriorities))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts empty; nothing in the constructor fills it.
        ''' </summary>
        Public Property AllContexts As List(Of TaskContext)
            Get
                Return _allContexts
            End Get
            Set
                If Not Equals(_allContexts, value) Then
                    _allContexts = value
                    OnPropertyChanged(NameOf(AllContexts))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changing the value reloads the board with the same OnUpdateTasks(True) call that filter
        ''' changes use.
        ''' </summary>
        Public Property LoadDummys As Boolean
            Get
                Return Me._loadDummys
            End Get
            Set
                If Me._loadDummys <> value Then
                    Me._loadDummys = value
                    OnPropertyChanged(NameOf(LoadDummys))
                    OnUpdateTasks(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Besides notifying the properties that depend on the selection, a change loads the detail
        ''' entity and the linked posts for the new task.
        ''' </summary>
        Public Property SelectedTask As BoardTask
            Get
                Return _selectedTask
            End Get
            Set
                ' While RefreshTasks is being raised, an attempt to clear the selection is
                ' ignored, so a view that resets its selection during the refresh keeps the
                ' current task; non-null values are still accepted.
                If (Not _isRefreshingTasks OrElse value IsNot Nothing) AndAlso Not Equals(_selectedTask, value) Then
                    _selectedTask = value
                    OnPropertyChanged(NameOf(SelectedTask))
                    OnPropertyChanged(NameOf(IsTaskSelected))
                    OnPropertyChanged(NameOf(CanDuplicateTask))
                    OnPropertyChanged(NameOf(CanEditTask))
                    ' TaskChanged events the detail editor raises while the new task loads are
                    ' dropped by TaskDetailChanged, so selecting a task does not itself trigger
                    ' OnUpdateTasks or RefreshTasks.
                    _supressDetailChanged = True
                    TrySetDetailTask()
                    TryLoadLinkedPosts()
                    _supressDetailChanged = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only set inside this class; each change calls TrySetTaskDetail after notifying.
        ''' </summary>
        Public Property DetailTask As TaskData
            Get
                Return _detailTask
            End Get
            Private Set
                If Not Equals(_detailTask, value) Then
                    _detailTask = value
                    OnPropertyChanged(NameOf(DetailTask))
                    TrySetTaskDetail()
                End If
            End Set
        End Property

        Public ReadOnly Property IsTaskSelected As Boolean
            Get
                Return Me._selectedTask IsNot Nothing
            End Get
        End Property

        Public Property Filter As Boolean
            Get
                Return Me._filter
            End Get
            Set
                ' Toggling the flag takes the same path as a selection change in any filter
                ' collection.
                If Me._filter <> value Then
                    Me._filter = value
                    OnPropertyChanged(NameOf(Filter))
                    FilterChanged(Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' True only for the duration of the OnUpdateTasks call made by FilterChanged.
        ''' </summary>
        Dim _isFilterTasks As Boolean
        ''' <summary>
        ''' The filter collections start as empty instances with no handler attached. Their
        ''' selection changes reach FilterChanged only after a collection has been assigned through
        ''' its property setter.
        ''' </summary>
        Dim _folders As SelectableCollection(Of TaskFolder) = New SelectableCollection(Of TaskFolder)
        Dim _contexts As SelectableCollection(Of TaskContext) = New SelectableCollection(Of TaskContext)
        Dim _editors As SelectableCollection(Of Employment) = New SelectableCollection(Of Employment)
        Dim _types As SelectableCollection(Of Models.Common.Type) = New SelectableCollection(Of Models.Common.Type)
        Dim _marker As SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.TaskMarkierungen)) = New SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.TaskMarkierungen))
        Dim _priorites As SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.TaskPrioritäten)) = New SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.TaskPrioritäten))
        ''' <summary>
        ''' Delegate supplied by the constructor that returns the predicate used to decide whether a
        ''' BoardTask passes the filter.
        ''' </summary>
        Private _getFilter As Func(Of Func(Of BoardTask, Boolean))
        Private _dispatcher As IDispatcher
        Private _tasksStorage As TasksStorage = New TasksStorage()
        Private _filterAvailable As Boolean = False

        ''' <summary>
        ''' The sender is ignored; the flag is cleared again as soon as OnUpdateTasks returns.
        ''' </summary>
        Private Sub FilterChanged(sender As Object)
            _isFilterTasks = True
            OnUpdateTasks(True)
            _isFilterTasks = False
        End Sub

        Public Property Folders As SelectableCollection(Of TaskFolder)
            Get
                Return Me._folders
            End Get
            Set
                If Not Equals(_folders, value) Then
                    ' The old collection is detached before the new one is attached, so a replaced
                    ' collection no longer triggers filtering and the handler is not attached
                    ' twice.
                    If _folders IsNot Nothing Then RemoveHandler _folders.IsSelectedChanged, AddressOf FilterChanged
                    _folders = value
                    AddHandler _folders.IsSelectedChanged, AddressOf FilterChanged
                    OnPropertyChanged(NameOf(Folders))
                End If
            End Set
        End Property

        Public Property Contexts As SelectableCollection(Of TaskContext)
            Get
                Return Me._contexts
            End Get
            Set
                If Not Equals(_contexts, value) Then
                    If _folders IsNot Nothing Then RemoveHandler _contexts.IsSelectedChanged, AddressOf FilterChanged
                    Me._contexts = value
                    AddHandler _contexts.IsSelectedChanged, AddressOf FilterChanged
                    OnPropertyChanged(NameOf(Contexts))
                End If
            End Set
        End Property

        Public Property Editors As SelectableCollection(Of Employment)
            Get
                Return Me._editors
            End Get
            Set
                ' No equality check here: assigning the current collection again removes and
                ' re-adds the handler and still raises PropertyChanged.
                If _editors IsNot Nothing Then RemoveHandler _editors.IsSelectedChanged, AddressOf FilterChanged
                _editors = value
                AddHandler _editors.IsSelectedChanged, AddressOf FilterChanged
                OnPropertyChanged(NameOf(Editors))
            End Set
        End Property

        Public Property Types As SelectableCollection(Of Models.Common.Type)
            Get
                Return Me._types
            End Get
            Set
                If _types IsNot Nothing Then RemoveHandler _types.IsSelectedChanged, AddressOf FilterChanged
                _types = value
                AddHandler _types.IsSelectedChanged, AddressOf FilterChanged
                OnPropertyChanged(NameOf(Types))
            End Set
        End Property

        Public Property Marker As SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.TaskMarkierungen))
            Get
                Return Me._marker
            End Get
            Set
                If Not Equals(_marker, value) Then
                    If _marker IsNot Nothing Then RemoveHandler _marker.IsSelectedChanged, AddressOf FilterChanged
                    _marker = value
                    AddHandler _marker.IsSelectedChanged, AddressOf FilterChanged
                    OnPropertyChanged(NameOf(Marker))
                End If
            End Set
        End Property

        Public Property Priorities As SelectableCollection(Of NameValuePair(Of HumanResourcesEnums.TaskPrioritäten))
            Get
                Return Me._priorites
            End Get
            Set
                If Not Equals(_priorites, value) Then
                    If _priorites IsNot Nothing Then RemoveHandler _priorites.IsSelectedChanged, AddressOf FilterChanged
                    _priorites = value
                    AddHandler _priorites.IsSelectedChanged, AddressOf FilterChanged
                    OnPropertyChanged(NameOf(Priorities))
                End If
            End Set
        End Property

        Public Event FocusTask As FocusTaskEventHandler

        ''' <summary>
        ''' Raised only while a task is selected, passing that task.
        ''' </summary>
        Private Sub FocusSelectedTask()
            If IsTaskSelected Then
                RaiseEvent FocusTask(Me, _selectedTask)
            End If
        End Sub

        ''' <summary>
        ''' Needs both a selection and a create command. The SelectedTask setter re-notifies this
        ''' property; CanCreateTask does not depend on the selection and is not re-notified.
        ''' </summary>
        Public ReadOnly Property CanDuplicateTask() As Boolean
            Get
                Return _selectedTask IsNot Nothing AndAlso _commands?.GetCreateTaskCommand() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanEditTask() As Boolean
            Get
                Return _selectedTask IsNot Nothing AndAlso _commands?.GetEditTaskCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Asks the detail editor to re-raise its detail notifications after an edit to
        ''' _detailTask.
        ''' </summary>
        Private Sub UpdateTaskDetail()
            _taskViewModel.OnPropertyChangedTaskDetail()
        End Sub

        Private _showEditorImage As Boolean

        Public Property ShowEditorImage As Boolean
            Get
                Return _showEditorImage
            End Get
            Set
                If _showEditorImage <> value Then
                    _showEditorImage = value
                    OnPropertyChanged(NameOf(ShowEditorImage))
                    ' Unlike the filter changes, this reloads with OnUpdateTasks(False).
                    OnUpdateTasks(False)
                End If
            End Set
        End Property

        ''' <summary>
        ''' True only while RefreshTasks is being raised; the SelectedTask setter reads it.
        ''' </summary>
        Dim _isRefreshingTasks As Boolean
        Dim _supressDetailChanged As Boolean

        ''' <summary>
        ''' Ignored while a selection change is loading the detail. When the editor reports
        ''' orderProperty as True, the board is rebuilt with OnUpdateTasks(True); otherwise only
        ''' RefreshTasks is raised.
        ''' </summary>
        Private Sub TaskDetailChanged(sender As Object, orderProperty As Boolean)

            If _supressDetailChanged Then
                Return
            End If

            If orderProperty Then
                OnUpdateTasks(True)
            Else
                _isRefreshingTasks = True
                RaiseEvent RefreshTasks(Me)
                _isRefreshingTasks = False
            End If

        End Sub

        Public Event RefreshTasks As RefreshTasksEventHandler

        ''' <summary>
        ''' BeginLocalEdit and EndLocalEdit bracket the whole removal, and the Finally block ends
        ''' the edit even on an exception or when nothing is removed. A task whose TaskUID is
        ''' Guid.Empty is left alone. The repository delete happens before the board removal, and
        ''' the save comes last.
        ''' </summary>
        Public Sub RemoveTask()
            Try
                Tasks.BeginLocalEdit()
                If _selectedTask IsNot Nothing Then
                    If _selectedTask.TaskUID <> Guid.Empty Then
                        _repository.Tasks.Delete(New TaskData(_selectedTask))
                        Tasks.Remove(_selectedTask)
                        ' Selects the first remaining task, or Nothing when the board is now
                        ' empty, and focuses it.
                        SelectedTask = Tasks.FirstOrDefault
                        FocusSelectedTask()
                        OnSaveChanges()
                    End If
                End If
            Catch ex As Exception
                ' Without services, an exception is caught and nothing further happens.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorDeletingTask, ex, NameOf(RemoveTask))
            Finally
                Tasks.EndLocalEdit()
            End Try
        End Sub

        Public ReadOnly Property CanCreateTask As Boolean
            Get
                Return _commands?.GetCreateTaskCommand() IsNot Nothing
            End Get
        End Property

        Public Event TaskStateChanged As TaskStateChangedEventHandler

        ''' <summary>
        ''' Raises TaskStateChanged with this view model as the sender.
        ''' </summary>
        Private Sub OnTaskStateChanged(task As BoardTask)
            RaiseEvent TaskStateChanged(Me, task)
        End Sub

        ''' <summary>
        ''' Maps each listed internal task status to the history action of the same meaning. Any
        ''' status not listed falls through to Zugewiesen.
        ''' </summary>
        Private Function GetHistoryActionFromStateInternal(state As HumanResourcesEnums.AufgabenStatusInternals) As HumanResourcesEnums.TaskHistorieAktionen
            Select Case state
                Case HumanResourcesEnums.AufgabenStatusInternals.Aktiv
                    Return HumanResourcesEnums.TaskHistorieAktionen.Aktiviert
                Case HumanResourcesEnums.AufgabenStatusInternals.Neu
                    Return HumanResourcesEnums.TaskHistorieAktionen.Erstellt
                Case HumanResourcesEnums.AufgabenStatusInternals.Abgeschlossen
                    Return HumanResourcesEnums.TaskHistorieAktionen.Abgeschlossen
                Case HumanResourcesEnums.AufgabenStatusInternals.Gestoppt
                    Return HumanResourcesEnums.TaskHistorieAktionen.Gestoppt
                Case HumanResourcesEnums.AufgabenStatusInternals.Geparkt
                    Return HumanResourcesEnums.TaskHistorieAktionen.Geparkt
                Case HumanResourcesEnums.AufgabenStatusInternals.Verworfen
                    Return HumanResourcesEnums.TaskHistorieAktionen.Verworfen
                Case Else
                    Return HumanResourcesEnums.TaskHistorieAktionen.Zugewiesen
            End Select
        End Function

        ''' <summary>
        ''' Copies the state's icon, name, sort id, UID, color and internal value onto the board
        ''' task, then calls Tasks.Update with False. A Nothing state leaves the task untouched.
        ''' </summary>
        Private Sub SetNewTaskStateData(task As BoardTask, state As State)
            If state IsNot Nothing Then
                task.StateIcon = state.Icon
                task.StateName = state.Name
                task.StateSortId = state.SortId
                task.StateUID = state.StateUID
                task.StateColor = state.Color
                ' InternalValue is cast directly to the status enum.
                task.StateType = CType(state.InternalValue, HumanResourcesEnums.AufgabenStatusInternals)
                Tasks.Update(task, False)
            End If
        End Sub

        ''' <summary>
        ''' True when any bucket of the selected set links to the given state UID through LinkUID.
        ''' For example, if the set's entry contains bucket B and B.LinkUID equals the state, the
        ''' result is True. With no selected set, or no entry for it, the result is False.
        ''' </summary>
        Private Function StateContainedInCurrentBucketSet(state As Guid) As Boolean
            Dim bucketSetTasks As New HashSet(Of Guid)
            ' The HashSet created above is replaced by TryGetValue's output.
            If _selectedBucketSet IsNot Nothing AndAlso _bucketAssignments.TryGetValue(_selectedBucketSet.BucketSetUID, bucketSetTasks) Then
                Return _allBuckets.Where(Function(s) bucketSetTasks.Contains(s.BucketUID)).Select(Function(s) s.LinkUID).Contains(state)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Runs only when the sprint command exists and a task is selected. The chosen sprint is
        ''' written to the detail entity together with the localized NotAssigned text. The entity is
        ''' marked changed, the task is checked against the current filter, then the changes are
        ''' saved and the board and detail editor are refreshed.
        ''' </summary>
        Public Sub SelectSprint()
            If _commands?.GetSelectSprintCommand() IsNot Nothing AndAlso IsTaskSelected Then
                Dim selectedSprint As Sprint = _commands?.GetSelectSprintCommand()?.SelectSprint(_selectedTask?.SprintUID)
                Me._detailTask.SetSprintData(selectedSprint, _services?.GetLocalizationService()?.NotAssigned)
                _repository.Tasks.MarkAsChanged(Me._detailTask)
                CheckTaskFitsInCurrentFilterOtherwiseRemove(_selectedTask)
                OnSaveChanges()
                OnUpdateTasks(False)
                UpdateTaskDetail()
            End If
        End Sub

        ''' <summary>
        ''' Writes the marker only to the detail entity, then saves and refreshes the board and the
        ''' detail editor in the same order as the other edit commands.
        ''' </summary>
        Public Sub ChangeMarker(newMarker As HumanResourcesEnums.TaskMarkierungen)
            If IsTaskSelected Then
                Me._detailTask.Marker = newMarker
                _repository.Tasks.MarkAsChanged(Me._detailTask)
                OnSaveChanges()
                OnUpdateTasks(False)
                UpdateTaskDetail()
            End If
        End Sub

        ''' <summary>
        ''' Same sequence as ChangeMarker, except that the new value is also written straight onto
        ''' the selected board task.
        ''' </summary>
        Public Sub ChangePrioritiy(newPriority As HumanResourcesEnums.TaskPrioritäten)
            If IsTaskSelected Then
                ' The priority is set on the board task and on the detail entity, which is what
                ' the repository marks as changed and saves.
                _selectedTask.Priority = newPriority
                Me._detailTask.Priority = newPriority
                _repository.Tasks.MarkAsChanged(_detailTask)
                OnSaveChanges()
                OnUpdateTasks(False)
                UpdateTaskDetail()
            End If
        End Sub

    End Class
End Namespace
