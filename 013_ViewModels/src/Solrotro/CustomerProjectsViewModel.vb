' Presents the user's customer projects and, for the selected project (or every listed one), its
' tasks, members, meetings and task folders, optionally grouping the tasks into scrum buckets.
' LoadProjectsAsync is the main entry: it fetches projects through GetProjects, builds the task
' filters once, picks the selection and then calls LoadProjectLinksAsync. Setting SelectedProject
' or SelectedBucketSetId starts the same loads through fire-and-forget wrappers that pass failures
' to the exception handler. Repository queries run on background tasks, and their results replace
' whole collections before change notifications are raised. GetSortedTasks orders tasks by
' priority and places each subtask directly after its parent.
Imports System.Collections.ObjectModel
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.Solrotro
Imports Models.TaskManagement
Imports Models.Pins
Imports Models.Feeds
Imports ViewModels.Solrotro.Queries
Imports ViewModels.Pins
Imports Models.Repositories
Imports CustomerProject = Models.CustomerManagement.CustomerProject
Imports Meeting = Models.Solrotro.Meeting

Namespace Solrotro
Partial Public Class CustomerProjectsViewModel
    Inherits AutoSaveViewModelBase
    Implements IAutoSaveListener

#Region "Fields"

    Private _repository As ISolrotroUnitOfWork
    Private _userEmploymentUID As Guid
    Private _customerProjects As ReadOnlyCollection(Of CustomerProject)
    Private _selectedProject As CustomerProject
    ''' <summary>
    ''' Passed unchanged to the repository's task query in GetProjectTasks.
    ''' </summary>
    Private _loadSubTasks As Boolean
    Private _filterOnProjectMember As Boolean
    Private _taskTypes As List(Of FilterData(Of Guid))
    Private _taskPrioritys As List(Of FilterData(Of HumanResourcesEnums.TaskPrioritäten))
    Private _selectedProjectMember As CustomerProjectMember
    ''' <summary>
    ''' While False, GetProjects ignores all the filter lists below and asks for every project of
    ''' the employment.
    ''' </summary>
    Private _filterInitialized As Boolean
    Private _filterCustomers As List(Of FilterData(Of Guid))
    Private _filterStates As List(Of FilterData(Of Guid?))
    Private _filterPinTyps As List(Of FilterData(Of Guid))
    Private _projectCategorys As List(Of FilterData(Of Guid))
    Private _projectGroups As List(Of FilterData(Of Guid))
    ''' <summary>
    ''' Read by GetTaskQuery: 0 selects the user's own tasks and 1 the tasks of the user's teams.
    ''' Any other value builds no task query.
    ''' </summary>
    Private _selectedFilterMode As Integer
    Private _selectedBucketSetId As Guid
    ''' <summary>
    ''' In Bucket mode, the bucket set is handed to the task query and AddBucketTaskDummys adds
    ''' placeholders for empty buckets. A bucket set change also reloads the tasks.
    ''' </summary>
    Private _selectedTaskGroupMode As TasksGroupMode
    ''' <summary>
    ''' Switches SelectedProjects from the single selected project to every listed project.
    ''' </summary>
    Private _loadAllSelectedProjectLinks As Boolean
    Private _getEmploymentComparissonIdsCommand As IGetEmploymentComparissonIdsCommand

#End Region

#Region "Project, members, tasks and buckets"

    Private _tasks As New ObservableCollection(Of ProjectTaskData)
    Private _selectedTask As ProjectTaskData
    Private _members As New ObservableCollection(Of CustomerProjectMember)
    Private _meetings As New ObservableCollection(Of Meeting)
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so bindings and the bucket placeholder loop
    ''' can enumerate it before the first load.
    ''' </summary>
    Private _taskFolders As IList(Of Selectable(Of TaskFolder)) = New Selectable(Of TaskFolder)() {}
    Private _buckets As IList(Of Models.ScrumBuckets.Bucket) = New Models.ScrumBuckets.Bucket() {}
    Private ReadOnly _createTaskCommand As ViewModels.Tasks.ICreateTaskCommand
    Private ReadOnly _editBucketsCommand As ScrumBuckets.IEditScrumBucketsCommand
    Private ReadOnly _createCustomerProjectCommand As CustomerManagement.ICreateCustomerProjectCommand
    Private ReadOnly _exceptionHandler As Services.IExceptionHandler
    Private ReadOnly _localizationService As Services.IViewModelStringsService

    ''' <summary>
    ''' The user's customer projects with the tasks, members and meetings of the selected one. The
    ''' filters start empty, so the first load shows every project of the user.
    ''' </summary>
    Public Sub New(repository As ISolrotroUnitOfWork, userEmploymentUID As Guid,
                   exceptionHandler As Services.IExceptionHandler, localizationService As Services.IViewModelStringsService,
                   Optional createTaskCommand As ViewModels.Tasks.ICreateTaskCommand = Nothing,
                   Optional editBucketsCommand As ScrumBuckets.IEditScrumBucketsCommand = Nothing,
                   Optional createCustomerProjectCommand As CustomerManagement.ICreateCustomerProjectCommand = Nothing,
                   Optional getEmploymentComparissonIdsCommand As IGetEmploymentComparissonIdsCommand = Nothing)
        ' Only the repository, exception handler and localization service go through ArgumentNull.
        ' The four commands are optional and may stay Nothing; GetProjects checks the
        ' comparison-ids command before using it.
        _repository = ArgumentNull(repository)
        _userEmploymentUID = userEmploymentUID
        _exceptionHandler = ArgumentNull(exceptionHandler)
        _localizationService = ArgumentNull(localizationService)
        _createTaskCommand = createTaskCommand
        _editBucketsCommand = editBucketsCommand
        _createCustomerProjectCommand = createCustomerProjectCommand
        _getEmploymentComparissonIdsCommand = getEmploymentComparissonIdsCommand
        ' The task filter lists start empty. LoadProjectsAsync treats an empty type list as "not
        ' yet loaded" and fills both lists on its first run.
        _taskTypes = New List(Of FilterData(Of Guid))
        _taskPrioritys = New List(Of FilterData(Of HumanResourcesEnums.TaskPrioritäten))
    End Sub

    Public ReadOnly Property Projects As ReadOnlyCollection(Of CustomerProject)
        Get
            Return _customerProjects
        End Get
    End Property

    ''' <summary>
    ''' Selecting a project loads its tasks, members, meetings and task folders.
    ''' </summary>
    Public Property SelectedProject As CustomerProject
        Get
            Return _selectedProject
        End Get
        Set(value As CustomerProject)
            ' Reassigning the same project is ignored, so it does not trigger a second reload of
            ' its links.
            If Object.Equals(_selectedProject, value) Then Return
            _selectedProject = value
            OnPropertyChanged(NameOf(SelectedProject))
            ' Fire-and-forget: the setter cannot await, so the wrapper catches and reports any
            ' load failure.
            TryLoadProjectLinks()
        End Set
    End Property

    Public ReadOnly Property Tasks As ObservableCollection(Of ProjectTaskData)
        Get
            Return _tasks
        End Get
    End Property

    Public Property SelectedTask As ProjectTaskData
        Get
            Return _selectedTask
        End Get
        Set(value As ProjectTaskData)
            If Object.Equals(_selectedTask, value) Then Return
            _selectedTask = value
            OnPropertyChanged(NameOf(SelectedTask))
            ' IsTaskSelected depends on the selected task, so its change is raised here too.
            OnPropertyChanged(NameOf(IsTaskSelected))
        End Set
    End Property

    ''' <summary>
    ''' Bucket placeholders have no task UID and do not count as a selected task.
    ''' </summary>
    Public ReadOnly Property IsTaskSelected As Boolean
        Get
            Return _selectedTask IsNot Nothing AndAlso _selectedTask.TaskUID <> Guid.Empty
        End Get
    End Property

    Public ReadOnly Property Members As ObservableCollection(Of CustomerProjectMember)
        Get
            Return _members
        End Get
    End Property

    Public Property SelectedProjectMember As CustomerProjectMember
        Get
            Return _selectedProjectMember
        End Get
        Set(value As CustomerProjectMember)
            If Object.Equals(_selectedProjectMember, value) Then Return
            _selectedProjectMember = value
            OnPropertyChanged(NameOf(SelectedProjectMember))
            ' IsProjectMemberSelected has no setter of its own, so it is notified here.
            OnPropertyChanged(NameOf(IsProjectMemberSelected))
        End Set
    End Property

    Public ReadOnly Property IsProjectMemberSelected As Boolean
        Get
            Return _selectedProjectMember IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Meetings As ObservableCollection(Of Meeting)
        Get
            Return _meetings
        End Get
    End Property

    Public ReadOnly Property TaskFolders As IList(Of Selectable(Of TaskFolder))
        Get
            Return _taskFolders
        End Get
    End Property

    Public ReadOnly Property Buckets As IList(Of Models.ScrumBuckets.Bucket)
        Get
            Return _buckets
        End Get
    End Property

    ''' <summary>
    ''' The bucket set whose buckets group the tasks; a change loads its buckets, and in bucket
    ''' grouping the tasks again.
    ''' </summary>
    Public Property SelectedBucketSetId As Guid
        Get
            Return _selectedBucketSetId
        End Get
        Set(value As Guid)
            ' An unchanged id returns early and skips the bucket reload.
            If _selectedBucketSetId = value Then Return
            _selectedBucketSetId = value
            OnPropertyChanged(NameOf(SelectedBucketSetId))
            TryLoadBuckets()
        End Set
    End Property

    ''' <summary>
    ''' The type of new tasks: the task type filter's choice when exactly one type is chosen.
    ''' </summary>
    Private ReadOnly Property TaskTypeId As Guid?
        Get
            ' Example: with "Keiner" and two types chosen, Count is 3 and the result is Nothing.
            ' With only "Keiner" chosen, the result is Guid.Empty rather than Nothing.
            Dim chosen = _taskTypes.Where(Function(s) s.IsSelected).ToList
            Return If(chosen.Count = 1, chosen(0).Value, CType(Nothing, Guid?))
        End Get
    End Property

    ''' <summary>
    ''' Loads the projects; the selected one stays selected while it is listed, else the first is
    ''' selected. loadLinks False skips loading the selected project's tasks and members.
    ''' </summary>
    Public Async Function LoadProjectsAsync(Optional loadLinks As Boolean = True) As Task
        Try
            ' BusyOperations is raised before any work and lowered in Finally, so it stays
            ' balanced even when a load fails.
            BusyOperations += 1
            ' GetProjects does its repository queries on a background task; the await returns the
            ' sorted read-only list.
            _customerProjects = Await Task.Factory.StartNew(Function() GetProjects())
            ' LoadTaskFilters always inserts "Keiner", so after the first run the count is at
            ' least 1 and the filters are never rebuilt.
            If _taskTypes.Count = 0 Then Await Task.Factory.StartNew(Sub() LoadTaskFilters())
            OnPropertyChanged(NameOf(Projects))
            ' The id is taken before the new list replaces the selection. With no prior selection,
            ' Guid.Empty is used and normally matches nothing.
            Dim selectedId = If(_selectedProject?.ProjectUID, Guid.Empty)
            ' The backing field is set directly, bypassing the setter, so TryLoadProjectLinks is
            ' not started. The links load at most once, below. An empty project list leaves no
            ' selection.
            _selectedProject = If(_customerProjects.FirstOrDefault(Function(s) s.ProjectUID = selectedId), _customerProjects.FirstOrDefault)
            OnPropertyChanged(NameOf(SelectedProject))
            ' Passing loadLinks False leaves the previous tasks, members, meetings and folders in
            ' place.
            If loadLinks Then Await LoadProjectLinksAsync()
        Catch ex As Exception
            _exceptionHandler.HandleException(_localizationService.ErrorLoadingData, ex, NameOf(LoadProjectsAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

    ''' <summary>
    ''' The task filters offer every task type, "Keiner" for tasks without one, and every priority,
    ''' each chosen, so the project's tasks show until the user narrows them.
    ''' </summary>
    Private Sub LoadTaskFilters()
        ' Every task type becomes a chosen filter entry, labelled with its name and valued by its
        ' type UID.
        _taskTypes = _repository.Typs.GetTypes(HumanResourcesEnums.TypTypen.Tasks).Select(Function(s) New FilterData(Of Guid)(s.Name, s.TypeUID, True)).ToList
        ' Placed first with value Guid.Empty, so tasks without a type can be included by the type
        ' filter.
        _taskTypes.Insert(0, New FilterData(Of Guid)("Keiner", Guid.Empty, True))
        ' One entry per priority value, labelled with its German name and chosen from the start.
        _taskPrioritys = FilterData(Of HumanResourcesEnums.TaskPrioritäten).CreateList(Function(s) HumanResourcesEnums.EnumNames.GetGermanName(s), Function(s) True)
    End Sub

    ''' <summary>
    ''' Async Sub cannot be awaited by the property setter, so exceptions are caught here instead of
    ''' escaping unobserved.
    ''' </summary>
    Private Async Sub TryLoadProjectLinks()
        Try
            Await LoadProjectLinksAsync()
        Catch ex As Exception
            _exceptionHandler.HandleException(_localizationService.ErrorLoadingData, ex, NameOf(TryLoadProjectLinks))
        End Try
    End Sub

    Private Async Sub TryLoadBuckets()
        Try
            Await LoadBucketsAsync()
        Catch ex As Exception
            _exceptionHandler.HandleException(_localizationService.ErrorLoadingData, ex, NameOf(TryLoadBuckets))
        End Try
    End Sub

    ''' <summary>
    ''' Has no Catch: failures reach the caller, which is TryLoadProjectLinks, LoadProjectsAsync or
    ''' LoadBucketsAsync.
    ''' </summary>
    Private Async Function LoadProjectLinksAsync() As Task
        Try
            BusyOperations += 1
            ' GetProjectLinks runs all four queries on a background task; SelectedProjects is read
            ' at the moment the task runs.
            Dim links = Await Task.Factory.StartNew(Function() GetProjectLinks(SelectedProjects))
            ' The collections are replaced, not cleared and refilled, which is why each one raises
            ' its own property change below.
            _tasks = links.Item1
            _members = links.Item2
            _meetings = links.Item3
            _taskFolders = links.Item4
            ' Cleared through the setters so that IsTaskSelected and IsProjectMemberSelected are
            ' notified as well; the old selections belong to the replaced lists.
            SelectedTask = Nothing
            SelectedProjectMember = Nothing
            OnPropertyChanged(NameOf(Tasks))
            OnPropertyChanged(NameOf(Members))
            OnPropertyChanged(NameOf(Meetings))
            OnPropertyChanged(NameOf(TaskFolders))
        Finally
            BusyOperations -= 1
        End Try
    End Function

    ''' <summary>
    ''' Loads the buckets of the selected bucket set, by sort id, and with them the tasks again.
    ''' </summary>
    Public Async Function LoadBucketsAsync() As Task
        ' The id is copied before the background task starts, so a later change to the field
        ' cannot mix two sets within one load.
        Dim setId = _selectedBucketSetId
        _buckets = Await Task.Factory.StartNew(Function()
                                                   ' First the bucket UIDs belonging to the set, then
                                                   ' the buckets themselves, sorted by SortID for
                                                   ' column order.
                                                   Dim ids = _repository.Bucket.BucketSetBucket.GetBucketSetBuckets(setId).Select(Function(s) s.BucketUID).ToList
                                                   Return CType(_repository.Bucket.Bucket.GetBuckets(ids).OrderBy(Function(s) s.SortID).ToList, IList(Of Models.ScrumBuckets.Bucket))
                                               End Function)
        OnPropertyChanged(NameOf(Buckets))
        ' Only in bucket grouping do the task rows depend on the buckets: both the placeholders
        ' and the query's bucket set change.
        If _selectedTaskGroupMode = TasksGroupMode.Bucket Then Await LoadProjectLinksAsync()
    End Function

    ''' <summary>
    ''' Puts the tasks back in their order after one was added.
    ''' </summary>
    Private Sub RefreshTasks()
        ' Runs the same hierarchical ordering as a fresh load, so a newly added task moves to its
        ' priority position or under its parent.
        _tasks = GetSortedTasks(_tasks)
        OnPropertyChanged(NameOf(Tasks))
    End Sub

    Private Function GetProjectMember(projectIds As IEnumerable(Of Guid)) As ObservableCollection(Of CustomerProjectMember)
        Return New ObservableCollection(Of CustomerProjectMember)(_repository.CustomerProjectMember.GetProjectMember(projectIds))
    End Function

    Private Function GetProjectMeetings(projectIds As IEnumerable(Of Guid)) As ObservableCollection(Of Meeting)
        ' Meetings are restricted to the user's employment as well as to the given projects.
        Return New ObservableCollection(Of Meeting)(_repository.SolrotroMeetings.GetEmploymentProjectMeetings(_userEmploymentUID, projectIds))
    End Function

    ''' <summary>
    ''' The task folders the tasks lie in, each offered selected.
    ''' </summary>
    Private Function GetTaskFolders(tasks As IEnumerable(Of ProjectTaskData)) As IList(Of Selectable(Of TaskFolder))
        ' Bucket placeholders have an empty task UID and are skipped, so their default folder UID
        ' is not looked up.
        Dim ids = tasks.Where(Function(s) s.TaskUID <> Guid.Empty).Select(Function(s) s.FolderUID).Distinct.ToList
        ' With no real tasks, an empty array is returned and the repository is not queried.
        If ids.Count = 0 Then Return New Selectable(Of TaskFolder)() {}
        ' SelectableObjectId carries the folder's ProjectUID, which lets a folder be matched to
        ' its project.
        Return _repository.TaskFolders.GetItems(ids).Select(Function(s) New Selectable(Of TaskFolder)(s) With {.SelectableObjectId = s.ProjectUID, .IsSelected = True}).ToList
    End Function

    ''' <summary>
    ''' Adds a placeholder without task UID for each bucket that no task lies in, so the bucket
    ''' shows as an empty column.
    ''' </summary>
    Private Sub AddBucketTaskDummys(tasks As ObservableCollection(Of ProjectTaskData))
        ' Example: with buckets A, B and C and tasks only in A, the set holds A, so placeholders
        ' are added for B and C. Before any bucket set is loaded, _buckets is empty and nothing is
        ' added.
        Dim used = New HashSet(Of Guid)(tasks.Where(Function(s) s.BucketUID.HasValue).Select(Function(s) s.BucketUID.Value))
        For Each bucket In _buckets.Where(Function(s) Not used.Contains(s.BucketUID))
            tasks.Add(New ProjectTaskData With {.BucketUID = bucket.BucketUID, .BucketName = bucket.Name, .BucketSortID = bucket.SortID})
        Next
    End Sub

#End Region

#Region "Methods"

    Public Function GetProjects() As ReadOnlyCollection(Of CustomerProject)
        Dim projects As List(Of CustomerProject)
        If _filterInitialized Then
            ' Each filter keeps only its chosen entries' values. The trailing identity Select
            ' leaves the values unchanged.
            Dim customerIds = _filterCustomers.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim stateUids = _filterStates.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList()
            Dim pinTypIds = _filterPinTyps.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim projectCategoryIds = _projectCategorys.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim projectGroupIds = _projectGroups.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim pinForProjectLinks As IEnumerable(Of Guid) = New List(Of Guid)()
            ' Pin links are looked up only when the empty pin-type entry is not chosen and the
            ' comparison-ids command exists. Otherwise an empty list is passed.
            If Not pinTypIds.Contains(Guid.Empty) AndAlso _getEmploymentComparissonIdsCommand IsNot Nothing Then
                ' The pins are searched for the chosen pin types and for the employment ids
                ' returned by the command; their LinkUIDs become the project ids used by the pin
                ' filter.
                pinForProjectLinks = _repository.Pins.Pins.GetPins(New CustomerProjectPinQuery(pinTypIds, _getEmploymentComparissonIdsCommand.GetEmploymentComparissonIds(_userEmploymentUID))).[Select](Function(s) s.LinkUID).ToList()
            End If

            ' Categories and groups are cast to Guid? to match the query's parameter types.
            Dim query As New CustomerProjectsQuery(customerIds, stateUids, pinForProjectLinks, projectCategoryIds.Cast(Of Guid?), projectGroupIds.Cast(Of Guid?))
            projects = _repository.CustomerProjects.GetProjectsForEmployment(_userEmploymentUID, query).OrderBy(Function(x) x.Name).ToList
        Else
            projects = _repository.CustomerProjects.GetProjectsForEmployment(_userEmploymentUID).OrderBy(Function(x) x.Name).ToList
        End If
        ' Enumerable.OrderBy is stable, so projects that tie on Priority and SortId keep the name
        ' order from the query. Example: two projects with Priority 1 and SortId 0 stay
        ' alphabetical.
        Return New ReadOnlyCollection(Of CustomerProject)(projects.OrderBy(Function(s) s.Priority).ThenBy(Function(s) s.SortId).ToList())
    End Function

    Private ReadOnly Property SelectedProjects As IEnumerable(Of Guid)
        Get
            If Not _loadAllSelectedProjectLinks Then
                If _selectedProject Is Nothing Then
                    ' With no selected project, the links are queried for no project ids at all.
                    Return {}
                End If

                Return {_selectedProject.ProjectUID}
            Else
                ' A lazy projection over the current project list, evaluated when the link queries
                ' run.
                Return _customerProjects.[Select](Function(s) s.ProjectUID)
            End If
        End Get
    End Property

    Private Function GetProjectLinks(projectIds As IEnumerable(Of Guid)) As Tuple(Of ObservableCollection(Of ProjectTaskData), ObservableCollection(Of CustomerProjectMember), ObservableCollection(Of Meeting), IList(Of Selectable(Of TaskFolder)))
        ' Tasks are fetched first because the task folders are derived from them.
        Dim tasks = GetTasks()
        ' Members and meetings use projectIds, while the tasks read SelectedProjects directly. In
        ' this class, both are the same value.
        Return New Tuple(Of ObservableCollection(Of ProjectTaskData), ObservableCollection(Of CustomerProjectMember), ObservableCollection(Of Meeting), IList(Of Selectable(Of TaskFolder)))(tasks, GetProjectMember(projectIds), GetProjectMeetings(projectIds), GetTaskFolders(tasks))
    End Function

    Private Function GetTasks() As ObservableCollection(Of ProjectTaskData)
        Dim query = GetTaskQuery()
        Dim tasks = GetProjectTasks(SelectedProjects, query)
        ' Placeholders are added after sorting, so they are not part of the hierarchy built by
        ' GetSortedTasks.
        If _selectedTaskGroupMode = TasksGroupMode.Bucket Then
            AddBucketTaskDummys(tasks)
        End If
        Return tasks
    End Function

    Private Function GetProjectTasks(projectIds As IEnumerable(Of Guid), query As IQuery(Of ProjectTaskData)) As ObservableCollection(Of ProjectTaskData)
        ' The bucket set is passed only in bucket grouping, along with the sub-task flag.
        Dim tasks = _repository.CustomerProjectTasks.GetTasks(projectIds, query, If(_selectedTaskGroupMode = TasksGroupMode.Bucket, _selectedBucketSetId, Nothing), _loadSubTasks, True)
        Return GetSortedTasks(tasks)
    End Function

    Private Function GetSortedTasks(tasks As IEnumerable(Of ProjectTaskData)) As ObservableCollection(Of ProjectTaskData)
        ' A missing or empty result yields a new empty collection, so callers always receive a
        ' list they can bind.
        If tasks Is Nothing OrElse tasks.Count = 0 Then
            Return New ObservableCollection(Of ProjectTaskData)
        End If

        ' Highest priority first, then SortPrefix and SortID. ToList fixes this order for the
        ' three passes that follow.
        tasks = tasks.OrderByDescending(Function(x) CInt(x.Priority)).ThenBy(Function(x) x.SortPrefix).ThenBy(Function(x) x.SortID).ToList()
        Dim childTasksByParent = GetTasksGroupedByParent(tasks)
        Dim result = New ObservableCollection(Of ProjectTaskData)()
        Dim usedTasks = New HashSet(Of Guid)()
        ' Used below to tell subtasks whose parent was loaded apart from orphans whose parent is
        ' outside the result.
        Dim loadedTaskIds = New HashSet(Of Guid)(tasks.[Select](Function(x) x.TaskUID))

        For Each task As ProjectTaskData In tasks
            ' An empty task UID marks a placeholder row. These rows go first, and Guid.Empty is
            ' added to usedTasks so the second pass skips them.
            If task.TaskUID = Nothing Then
                result.Add(task)
                usedTasks.Add(task.TaskUID)
            End If
        Next

        For Each task In tasks
            If usedTasks.Contains(task.TaskUID) Then
                Continue For
            End If

            ' Every task with a non-empty parent has an entry here because it is itself listed
            ' under that parent. So a subtask whose parent is loaded is placed only when AddTask
            ' reaches its parent.
            If task.ParentTaskUID.HasValue AndAlso childTasksByParent.ContainsKey(task.ParentTaskUID.Value) AndAlso loadedTaskIds.Contains(task.ParentTaskUID.Value) Then
                Continue For
            End If

            ' Places a top-level task or an orphaned subtask, then recursively places its loaded
            ' children. Example: with P, Q and a child C of P, the result is P, C, Q.
            AddTask(task, usedTasks, childTasksByParent, result)
        Next

        Return result
    End Function

    Private Shared Function GetTasksGroupedByParent(tasks As IEnumerable(Of ProjectTaskData)) As Dictionary(Of Guid, List(Of ProjectTaskData))
        Dim childTasksByParent = New Dictionary(Of Guid, List(Of ProjectTaskData))()
        Dim tasksForParent As List(Of ProjectTaskData) = Nothing

        For Each entry In tasks
            ' Tasks whose parent is Nothing or Guid.Empty are top-level and get no entry.
            If entry.ParentTaskUID Is Nothing OrElse entry.ParentTaskUID = Guid.Empty Then
                Continue For
            End If

            If Not childTasksByParent.TryGetValue(entry.ParentTaskUID.Value, tasksForParent) Then
                tasksForParent = New List(Of ProjectTaskData)()
                childTasksByParent.Add(entry.ParentTaskUID.Value, tasksForParent)
            End If

            ' Children are added in the already-sorted order, so siblings appear by priority under
            ' their parent.
            tasksForParent.Add(entry)
        Next

        Return childTasksByParent
    End Function

    Private Shared Sub AddTask(task As ProjectTaskData, usedTasks As HashSet(Of Guid), childTasksByParent As Dictionary(Of Guid, List(Of ProjectTaskData)), result As ObservableCollection(Of ProjectTaskData))
        ' usedTasks stops a task from being placed twice, even if it is reached both from a parent
        ' and from the main loop.
        If Not usedTasks.Contains(task.TaskUID) Then
            result.Add(task)
            usedTasks.Add(task.TaskUID)
            Dim childTasks As List(Of ProjectTaskData) = Nothing

            If childTasksByParent.TryGetValue(task.TaskUID, childTasks) Then
                For Each t In childTasks
                    ' Depth-first: a child's own subtasks follow it before the next sibling is
                    ' placed.
                    AddTask(t, usedTasks, childTasksByParent, result)
                Next
            End If
        End If
    End Sub

    Private Function GetTaskQuery() As IQuery(Of ProjectTaskData)
        Dim employment = _repository.Employments.GetItem(_userEmploymentUID)

        ' Without an employment record, no query is built and Nothing is passed on to the task
        ' lookup.
        If employment Is Nothing Then
            Return Nothing
        End If

        Dim taskTypeIds = _taskTypes.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value)
        Dim taskPrioIds = _taskPrioritys.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value)
        Dim taskQuery As IQuery(Of ProjectTaskData) = Nothing

        ' A selected member, with member filtering on, overrides the filter mode and shows that
        ' member's tasks.
        If _filterOnProjectMember AndAlso _selectedProjectMember IsNot Nothing Then
            taskQuery = New ProjectTasksQueryEmployeeTasks(_selectedProjectMember.EmploymentUID, taskTypeIds, taskPrioIds)
        Else

            Select Case _selectedFilterMode

                Case 0
                    taskQuery = New ProjectTasksQueryEmployeeTasks(employment.EmploymentUID, taskTypeIds, taskPrioIds)

                Case 1
                    ' Team mode passes the employment's teams along with its UID.
                    taskQuery = New ProjectTasksQueryTeamTasks(employment.EmploymentUID, employment.Teams, taskTypeIds, taskPrioIds)
            End Select
        End If

        Return taskQuery
    End Function

#End Region

End Class
End Namespace
