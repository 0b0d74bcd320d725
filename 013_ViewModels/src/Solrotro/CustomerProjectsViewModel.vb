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
    Private _loadSubTasks As Boolean
    Private _filterOnProjectMember As Boolean
    Private _taskTypes As List(Of FilterData(Of Guid))
    Private _taskPrioritys As List(Of FilterData(Of HumanResourcesEnums.TaskPrioritäten))
    Private _selectedProjectMember As CustomerProjectMember
    Private _filterInitialized As Boolean
    Private _filterCustomers As List(Of FilterData(Of Guid))
    Private _filterStates As List(Of FilterData(Of Guid?))
    Private _filterPinTyps As List(Of FilterData(Of Guid))
    Private _projectCategorys As List(Of FilterData(Of Guid))
    Private _projectGroups As List(Of FilterData(Of Guid))
    Private _selectedFilterMode As Integer
    Private _selectedBucketSetId As Guid
    Private _selectedTaskGroupMode As TasksGroupMode
    Private _loadAllSelectedProjectLinks As Boolean
    Private _getEmploymentComparissonIdsCommand As IGetEmploymentComparissonIdsCommand

#End Region

#Region "Methods"

    Public Function GetProjects() As ReadOnlyCollection(Of CustomerProject)
        Dim projects As List(Of CustomerProject)
        If _filterInitialized Then
            Dim customerIds = _filterCustomers.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim stateUids = _filterStates.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList()
            Dim pinTypIds = _filterPinTyps.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim projectCategoryIds = _projectCategorys.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim projectGroupIds = _projectGroups.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value).[Select](Function(x) x).ToList
            Dim pinForProjectLinks As IEnumerable(Of Guid) = New List(Of Guid)()
            ' A selected Guid.Empty pin type, or no comparison command, leaves pinForProjectLinks
            ' empty and skips the pin lookup.
            If Not pinTypIds.Contains(Guid.Empty) AndAlso _getEmploymentComparissonIdsCommand IsNot Nothing Then
                pinForProjectLinks = _repository.Pins.Pins.GetPins(New CustomerProjectPinQuery(pinTypIds, _getEmploymentComparissonIdsCommand.GetEmploymentComparissonIds(_userEmploymentUID))).[Select](Function(s) s.LinkUID).ToList()
            End If

            Dim query As New CustomerProjectsQuery(customerIds, stateUids, pinForProjectLinks, projectCategoryIds.Cast(Of Guid?), projectGroupIds.Cast(Of Guid?))
            projects = _repository.CustomerProjects.GetProjectsForEmployment(_userEmploymentUID, query).OrderBy(Function(x) x.Name).ToList
        Else
            projects = _repository.CustomerProjects.GetProjectsForEmployment(_userEmploymentUID).OrderBy(Function(x) x.Name).ToList
        End If
        ' OrderBy is stable, so the earlier Name ordering stays as the last tiebreak. For example,
        ' priority 1/sort 2 "B" and 1/2 "A" come out as A, B.
        Return New ReadOnlyCollection(Of CustomerProject)(projects.OrderBy(Function(s) s.Priority).ThenBy(Function(s) s.SortId).ToList())
    End Function

    Private ReadOnly Property SelectedProjects As IEnumerable(Of Guid)
        Get
            If Not _loadAllSelectedProjectLinks Then
                If _selectedProject Is Nothing Then
                    ' With no project selected, the task query gets an empty ID list.
                    Return {}
                End If

                Return {_selectedProject.ProjectUID}
            Else
                ' This needs _customerProjects to be set, or the Select call fails.
                Return _customerProjects.[Select](Function(s) s.ProjectUID)
            End If
        End Get
    End Property

    Private Function GetProjectLinks(projectIds As IEnumerable(Of Guid)) As Tuple(Of ObservableCollection(Of ProjectTaskData), ObservableCollection(Of CustomerProjectMember), ObservableCollection(Of Meeting), IList(Of Selectable(Of TaskFolder)))
        ' Tasks come from SelectedProjects, not projectIds. They are loaded once and reused for
        ' the folders.
        Dim tasks = GetTasks()
        Return New Tuple(Of ObservableCollection(Of ProjectTaskData), ObservableCollection(Of CustomerProjectMember), ObservableCollection(Of Meeting), IList(Of Selectable(Of TaskFolder)))(tasks, GetProjectMember(projectIds), GetProjectMeetings(projectIds), GetTaskFolders(tasks))
    End Function

    Private Function GetTasks() As ObservableCollection(Of ProjectTaskData)
        Dim query = GetTaskQuery()
        Dim tasks = GetProjectTasks(SelectedProjects, query)
        If _selectedTaskGroupMode = TasksGroupMode.Bucket Then
            AddBucketTaskDummys(tasks)
        End If
        Return tasks
    End Function

    Private Function GetProjectTasks(projectIds As IEnumerable(Of Guid), query As IQuery(Of ProjectTaskData)) As ObservableCollection(Of ProjectTaskData)
        ' Outside bucket mode, If infers Guid here, so Guid.Empty is passed, not a null.
        Dim tasks = _repository.CustomerProjectTasks.GetTasks(projectIds, query, If(_selectedTaskGroupMode = TasksGroupMode.Bucket, _selectedBucketSetId, Nothing), _loadSubTasks, True)
        Return GetSortedTasks(tasks)
    End Function

    Private Function GetSortedTasks(tasks As IEnumerable(Of ProjectTaskData)) As ObservableCollection(Of ProjectTaskData)
        If tasks Is Nothing OrElse tasks.Count = 0 Then
            Return New ObservableCollection(Of ProjectTaskData)
        End If

        ' Order is priority descending (by its integer value), then SortPrefix, then SortID.
        ' ToList fixes this order once, and children keep it under each parent because they are
        ' grouped from this sorted list.
        tasks = tasks.OrderByDescending(Function(x) CInt(x.Priority)).ThenBy(Function(x) x.SortPrefix).ThenBy(Function(x) x.SortID).ToList()
        Dim childTasksByParent = GetTasksGroupedByParent(tasks)
        Dim result = New ObservableCollection(Of ProjectTaskData)()
        Dim usedTasks = New HashSet(Of Guid)()

        For Each task As ProjectTaskData In tasks
            ' Nothing on a Guid compares with Guid.Empty. Entries without an ID go to the top, in
            ' sorted order.
            If task.TaskUID = Nothing Then
                result.Add(task)
            End If
        Next

        For Each task In tasks
            If usedTasks.Contains(task.TaskUID) Then
                Continue For
            End If

            ' Every task with a non-empty parent has an entry here because it is itself listed
            ' under that parent. So a subtask is placed only when AddTask reaches its parent.
            If task.ParentTaskUID.HasValue AndAlso childTasksByParent.ContainsKey(task.ParentTaskUID.Value) Then
                Continue For
            End If

            AddTask(task, usedTasks, childTasksByParent, result)
        Next

        Return result
    End Function

    Private Shared Function GetTasksGroupedByParent(tasks As IEnumerable(Of ProjectTaskData)) As Dictionary(Of Guid, List(Of ProjectTaskData))
        Dim childTasksByParent = New Dictionary(Of Guid, List(Of ProjectTaskData))()
        Dim tasksForParent As List(Of ProjectTaskData) = Nothing

        For Each entry In tasks
            ' A null or empty parent marks a top-level task.
            If entry.ParentTaskUID Is Nothing OrElse entry.ParentTaskUID = Guid.Empty Then
                Continue For
            End If

            If Not childTasksByParent.TryGetValue(entry.ParentTaskUID.Value, tasksForParent) Then
                tasksForParent = New List(Of ProjectTaskData)()
                childTasksByParent.Add(entry.ParentTaskUID.Value, tasksForParent)
            End If

            tasksForParent.Add(entry)
        Next

        Return childTasksByParent
    End Function

    ''' <summary>
    ''' Depth-first: a task is followed directly by its children, then their children. usedTasks
    ''' keeps each TaskUID to one entry and ends recursion when an ID repeats.
    ''' </summary>
    Private Shared Sub AddTask(task As ProjectTaskData, usedTasks As HashSet(Of Guid), childTasksByParent As Dictionary(Of Guid, List(Of ProjectTaskData)), result As ObservableCollection(Of ProjectTaskData))
        If Not usedTasks.Contains(task.TaskUID) Then
            result.Add(task)
            usedTasks.Add(task.TaskUID)
            Dim childTasks As List(Of ProjectTaskData) = Nothing

            If childTasksByParent.TryGetValue(task.TaskUID, childTasks) Then
                For Each t In childTasks
                    AddTask(t, usedTasks, childTasksByParent, result)
                Next
            End If
        End If
    End Sub

    Private Function GetTaskQuery() As IQuery(Of ProjectTaskData)
        Dim employment = _repository.Employments.GetItem(_userEmploymentUID)

        If employment Is Nothing Then
            ' Nothing is returned when the employment is not found. That Nothing is passed on to
            ' the task repository.
            Return Nothing
        End If

        ' These are deferred, so IsSelected is read when the query enumerates them.
        Dim taskTypeIds = _taskTypes.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value)
        Dim taskPrioIds = _taskPrioritys.Where(Function(s) s.IsSelected).[Select](Function(s) s.Value)
        Dim taskQuery As IQuery(Of ProjectTaskData) = Nothing

        ' A chosen project member overrides the filter mode.
        If _filterOnProjectMember AndAlso _selectedProjectMember IsNot Nothing Then
            taskQuery = New ProjectTasksQueryEmployeeTasks(_selectedProjectMember.EmploymentUID, taskTypeIds, taskPrioIds)
        Else

            ' Modes other than 0 and 1 leave taskQuery as Nothing.
            Select Case _selectedFilterMode

                Case 0
                    taskQuery = New ProjectTasksQueryEmployeeTasks(employment.EmploymentUID, taskTypeIds, taskPrioIds)

                Case 1
                    taskQuery = New ProjectTasksQueryTeamTasks(employment.EmploymentUID, employment.Teams, taskTypeIds, taskPrioIds)
            End Select
        End If

        Return taskQuery
    End Function

#End Region

End Class
End Namespace
