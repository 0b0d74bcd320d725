' Reads tasks as board tasks and lets a board move a task from one group to another. Each read
' opens a read-only context, loads the base task rows, wraps them in BoardTask, and then runs the
' information, grouping and sort steps on them. The sprint, project, team and editor variants swap
' one filter set on the caller's SmartView, run the general view query or build an observer, and
' put the original set back in a Finally block. Observers get the context factory, GetBoardTask as
' the loader for one task and the view's filter expression. ChangeGroup copies a group's display
' fields from a template task kept in the per-grouping dictionaries, then recomputes that task's
' grouping.
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Models.TaskManagement
Imports Models.TELDARA
Imports Repositories.TaskManagement
Imports System.Data.Entity
Imports TableDependency.SqlClient.Exceptions

Namespace Solrotro.Tasks
Partial Public Class TaskBoardRepository
    Inherits ListTaskRepository
    Implements ITaskBoardRepository

    ''' <summary>
    ''' The factory goes to the base class, and every method here gets a fresh context from it
    ''' through _contextFactory.
    ''' </summary>
    Public Sub New(ByVal contextFactory As Func(Of Entities))
        MyBase.New(contextFactory)
    End Sub

    ''' <summary>
    ''' Each dictionary maps a group id to a board task that already carries that group's display
    ''' fields, and ChangeGroup copies those fields from it. These are instance fields, so their
    ''' contents last as long as this repository object.
    ''' </summary>
    Private _customerProjectInfos As New Dictionary(Of Guid, BoardTask)
    Private _editorInfos As New Dictionary(Of Guid, BoardTask)
    Private _sprintInfos As New Dictionary(Of Guid, BoardTask)
    Private _stateInfos As New Dictionary(Of Guid, BoardTask)
    Private _typeInfos As New Dictionary(Of Guid, BoardTask)
    Private _goalInfos As New Dictionary(Of Guid, BoardTask)
    Private _chapterInfos As New Dictionary(Of Guid, BoardTask)


    Public Overloads Function GetTask(id As Guid) As BoardTask Implements ITaskBoardRepository.GetTask
        ' Opening the connection explicitly keeps it open for the whole Using block, so the
        ' lookups that follow share one connection instead of reopening it for each query.
        Using context = _contextFactory(): SetAsReadOnly(context.Configuration)
            context.Database.Connection.Open()
            Return GetBoardTask(context, id)
        End Using

    End Function

    Private Function GetBoardTask(context As Entities, id As Guid) As BoardTask
        Dim task As BoardTask
        ' The base overload loads the task on the same context, and BoardTask wraps it before the
        ' board steps run on a one-element array.
        task = New BoardTask(GetTask(context, id))
        SetBoardTaskInformation(context, {task})
        SetInfos({task})
        SetTaskInternalSort({task})
        Return task

    End Function


    Public Overloads Function GetTasks(ids As IEnumerable(Of Guid), view As SmartView) As IEnumerable(Of BoardTask) Implements ITaskBoardRepository.GetTasks
        Using context = _contextFactory(): SetAsReadOnly(context.Configuration)
            context.Database.Connection.Open()
            ' Here the base GetTasks(ids) is called without the open context, and grouping runs
            ' before SetInfos, unlike in GetViewTasks.
            Dim tasks = GetTasks(ids).Select(Function(task) New BoardTask(task)).ToList
            SetBoardTaskInformation(context, tasks)
            SetTaskGrouping(tasks, view)
            SetInfos(tasks)
            SetTaskInternalSort(tasks)
            Return tasks
        End Using
    End Function

    Public Function GetViewTasks(view As SmartView, userEmploymentId As Guid) As IList(Of BoardTask) Implements ITaskBoardRepository.GetViewTasks
        Using context = _contextFactory(): SetAsReadOnly(context.Configuration)
            context.Database.Connection.Open()
            ' The tasks are materialised with ToList so the later steps all work on the same
            ' BoardTask instances that are returned.
            Dim tasks = GetTasks(context, view, userEmploymentId).Select(Function(task) New BoardTask(task)).ToList()
            SetBoardTaskInformation(context, tasks)
            SetInfos(tasks)
            SetTaskGrouping(tasks, view)
            SetTaskInternalSort(tasks)
            Return tasks
        End Using
    End Function

    Public Function GetSprintTasks(ids As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IList(Of BoardTask) Implements ITaskBoardRepository.GetSprintTasks
        ' With no view there is nothing to filter, so an empty array comes back and the view's
        ' filters are left alone.
        If view Is Nothing Then Return {}
        Dim originalFilter = view.FilterSprints
        ' An empty id list becomes a single Guid.Empty, so the filter set handed to the view
        ' always holds at least one id.
        If Not ids.Any Then ids = {Guid.Empty}
        ' The caller's view is changed in place. Code that reads the same view during this call
        ' sees the temporary sprint set.
        view.FilterSprints = New HashSet(Of Guid)(ids)
        Try
            Return GetViewTasks(view, userEmploymentId)
        Catch exception As Exception
            Throw exception
        Finally
            ' Runs whether the query returns or throws, so the view's original sprint filter
            ' always comes back.
            view.FilterSprints = originalFilter
        End Try
    End Function


    Private Sub SetBoardTaskData(context As Entities, task As BoardTask)
        ' A null task is ignored. Otherwise the list fields are refilled first and the board
        ' fields after, on one-element arrays.
        If task Is Nothing Then Exit Sub
        SetTaskInformations(context, {task})
        SetBoardTaskInformation(context, {task})
    End Sub

    ''' <summary>
    ''' Fills the tasks' list fields again from their stored rows, as a list task is read.
    ''' </summary>
    Private Sub SetTaskInformations(context As Entities, tasks As IEnumerable(Of BoardTask))
        Dim ids = tasks.Select(Function(t) t.TaskUID).ToList()
        ' Only rows whose key is in the task list are read, keyed by TaskUID. A task without a
        ' stored row keeps its current values.
        Dim rows = context.TasksSet.Where(Function(x) ids.Contains(x.TaskUID)).ToDictionary(Function(x) x.TaskUID)
        Dim row As Lorvator.DataModels.HumanResources.Tasks = Nothing
        For Each task In tasks
            If rows.TryGetValue(task.TaskUID, row) Then Fill(task, row)
        Next
    End Sub

    ''' <summary>
    ''' The view's filter over the stored tasks, which the observers apply to each changed row. The
    ''' filter needs no database; the context the callers open for it is closed here.
    ''' </summary>
    Private Function GetSmartViewDbFilter(context As Entities, view As SmartView, userEmploymentId As Guid) As Linq.Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Tasks, Boolean))
        context.Dispose()
        Return ViewFilter(view, userEmploymentId)
    End Function


    Public Function GetCustomerProjectTasks(projectIds As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IList(Of BoardTask) Implements ITaskBoardRepository.GetCustomerProjectTasks
        If view Is Nothing Then Return {}
        Dim originalFilter = view.FilterCustomerProjects
        ' Same pattern as the sprint variant: for example, an empty project list gives the filter
        ' {Guid.Empty}, the view query runs, and the old project filter is restored.
        If Not projectIds.Any Then projectIds = {Guid.Empty}
        view.FilterCustomerProjects = New HashSet(Of Guid)(projectIds)
        Try
            Return GetViewTasks(view, userEmploymentId)
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterCustomerProjects = originalFilter
        End Try
    End Function

    Public Function GetTeamTasks(teamIds As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IList(Of BoardTask) Implements ITaskBoardRepository.GetTeamTasks
        If view Is Nothing Then Return {}
        Dim originalFilter = view.FilterTeams
        ' An empty team list likewise becomes {Guid.Empty} before the swap.
        If Not teamIds.Any Then teamIds = {Guid.Empty}
        view.FilterTeams = New HashSet(Of Guid)(teamIds)
        Try
            Return GetViewTasks(view, userEmploymentId)
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterTeams = originalFilter
        End Try
    End Function


    Public Function GetEmploymentViewTasks(employmentIds As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IList(Of BoardTask) Implements ITaskBoardRepository.GetEmploymentViewTasks
        If view Is Nothing Then Return {}
        Dim originalFilter = view.FilterEditors
        ' Editors are filtered by employment id, and an empty list becomes {Guid.Empty}.
        If Not employmentIds.Any Then employmentIds = {Guid.Empty}
        view.FilterEditors = New HashSet(Of Guid)(employmentIds)
        Try
            Return GetViewTasks(view, userEmploymentId)
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterEditors = originalFilter
        End Try
    End Function

    Public Function GetViewTasksObserver(view As SmartView, userEmploymentId As Guid) As IObserver(Of BoardTask) Implements ITaskBoardRepository.GetViewTasksObserver
        If view Is Nothing Then Return Nothing
        Try
            ' The filter is built before the constructor runs, and it is built on a context that
            ' GetSmartViewDbFilter disposes itself. A ServiceBrokerNotEnabledException is thrown
            ' when the database cannot deliver change notifications. In that case the method
            ' returns Nothing instead of an observer, and callers must allow for that.
            Return New BoardTaskObserver(_contextFactory, AddressOf GetBoardTask, GetSmartViewDbFilter(_contextFactory(), view, userEmploymentId))
        Catch exception As ServiceBrokerNotEnabledException
            Return Nothing
        Catch exception As Exception
            Throw exception
        End Try
    End Function


    Public Function GetSprintTaskObserver(ids As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IObserver(Of BoardTask) Implements ITaskBoardRepository.GetSprintTaskObserver
        If view Is Nothing Then Return Nothing
        Dim originalFilter = view.FilterSprints
        If Not ids.Any Then ids = {Guid.Empty}
        view.FilterSprints = New HashSet(Of Guid)(ids)
        Try
            ' The filter expression is built while the temporary sprint set is in place. The
            ' Finally block restores the view only after the observer exists or the call has
            ' failed.
            Return New BoardTaskObserver(_contextFactory, AddressOf GetBoardTask, GetSmartViewDbFilter(_contextFactory(), view, userEmploymentId))
        Catch exception As ServiceBrokerNotEnabledException
            Return Nothing
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterSprints = originalFilter
        End Try
    End Function

    Public Function GetCustomerProjectTasksObserver(projectIds As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IObserver(Of BoardTask) Implements ITaskBoardRepository.GetCustomerProjectTasksObserver
        If view Is Nothing Then Return Nothing
        Dim originalFilter = view.FilterCustomerProjects
        If Not projectIds.Any Then projectIds = {Guid.Empty}
        view.FilterCustomerProjects = New HashSet(Of Guid)(projectIds)
        Try
            ' Built the same way as the sprint observer, but with the project filter swapped.
            Return New BoardTaskObserver(_contextFactory, AddressOf GetBoardTask, GetSmartViewDbFilter(_contextFactory(), view, userEmploymentId))
        Catch exception As ServiceBrokerNotEnabledException
            Return Nothing
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterCustomerProjects = originalFilter
        End Try
    End Function

    Public Function GetTeamTasksObserver(teamIds As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IObserver(Of BoardTask) Implements ITaskBoardRepository.GetTeamTasksObserver
        If view Is Nothing Then Return Nothing
        Dim originalFilter = view.FilterTeams
        If Not teamIds.Any Then teamIds = {Guid.Empty}
        view.FilterTeams = New HashSet(Of Guid)(teamIds)
        Try
            ' Built the same way, with the team filter swapped.
            Return New BoardTaskObserver(_contextFactory, AddressOf GetBoardTask, GetSmartViewDbFilter(_contextFactory(), view, userEmploymentId))
        Catch exception As ServiceBrokerNotEnabledException
            Return Nothing
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterTeams = originalFilter
        End Try
    End Function

    Public Function GetEmploymentViewTasksObserver(employmentIds As IEnumerable(Of Guid), view As SmartView, userEmploymentId As Guid) As IObserver(Of BoardTask) Implements ITaskBoardRepository.GetEmploymentViewTasksObserver
        If view Is Nothing Then Return Nothing
        Dim originalFilter = view.FilterEditors
        If Not employmentIds.Any Then employmentIds = {Guid.Empty}
        view.FilterEditors = New HashSet(Of Guid)(employmentIds)
        Try
            ' Built the same way, with the editor filter swapped.
            Return New BoardTaskObserver(_contextFactory, AddressOf GetBoardTask, GetSmartViewDbFilter(_contextFactory(), view, userEmploymentId))
        Catch exception As ServiceBrokerNotEnabledException
            Return Nothing
        Catch exception As Exception
            Throw exception
        Finally
            view.FilterEditors = originalFilter
        End Try
    End Function

    Public Sub ChangeGroup(task As BoardTask, grouping As TaskGroupings, newGroupId As Guid) Implements ITaskBoardRepository.ChangeGroup
        ' Only the seven listed groupings are handled. Any other value leaves the task unchanged.
        Select Case grouping
            Case TaskGroupings.CustomerProject
                SetNewCustomerProjectInfo(task, newGroupId)
            Case TaskGroupings.Editor
                SetNewEditorInfo(task, newGroupId)
            Case TaskGroupings.Sprint
                SetNewSprintInfo(task, newGroupId)
            Case TaskGroupings.State
                SetNewStateInfo(task, newGroupId)
            Case TaskGroupings.Type
                SetNewTypInfo(task, newGroupId)
            Case TaskGroupings.Goal
                SetNewGoalInfo(task, newGroupId)
            Case TaskGroupings.Chapter
                SetNewChapterInfo(task, newGroupId)
        End Select
    End Sub

    Private Sub SetNewCustomerProjectInfo(task As BoardTask, newGroup As Guid)

        Dim template As BoardTask = Nothing
        ' A target group with no template is ignored. For example, moving to project X with no
        ' entry for X in _customerProjectInfos leaves the task's project fields as they were.
        If Not _customerProjectInfos.TryGetValue(newGroup, template) Then Exit Sub
        ' The project id comes from the key passed in, while name and sort id come from the
        ' template.
        task.CustomerProjectId = newGroup
        task.CustomerProjectName = template.CustomerProjectName
        task.CustomerProjectSortId = template.CustomerProjectSortId
        ' The grouping is recomputed only after all the copied fields are set, so it sees the new
        ' project.
        SetCustomerProjectGrouping(task)

    End Sub

    Private Sub SetNewEditorInfo(task As BoardTask, newGroup As Guid)
        Dim template As BoardTask = Nothing
        ' An unknown editor group id is ignored. The UID is taken from the template, not from
        ' newGroup.
        If Not _editorInfos.TryGetValue(newGroup, template) Then Exit Sub
        task.EditorImage = template.EditorImage
        task.EditorName = template.EditorName
        task.EditorShortName = template.EditorShortName
        task.EditorUID = template.EditorUID
        SetEditorGrouping(task)
    End Sub

    Private Sub SetNewSprintInfo(task As BoardTask, newGroup As Guid)
        Dim template As BoardTask = Nothing
        ' An unknown sprint id is ignored. SprintUID is copied from the template together with its
        ' name and sort id.
        If Not _sprintInfos.TryGetValue(newGroup, template) Then Exit Sub
        task.SprintName = template.SprintName
        task.SprintSortId = template.SprintSortId
        task.SprintUID = template.SprintUID
        SetSprintGrouping(task)
    End Sub

    Private Sub SetNewStateInfo(task As BoardTask, newGroup As Guid)
        Dim template As BoardTask = Nothing
        ' Unlike the other groupings, a missing state gets one chance to be added. If
        ' AddMissingState reports success, the method calls itself to repeat the lookup. If it
        ' reports failure, the task is left unchanged.
        If Not _stateInfos.TryGetValue(newGroup, template) Then
            If AddMissingState(newGroup) Then SetNewStateInfo(task, newGroup)
            Exit Sub
        End If
        ' All six state fields come from the same template, so colour, icon, name, sort id, type
        ' and UID stay consistent with each other.
        task.StateColor = template.StateColor
        task.StateIcon = template.StateIcon
        task.StateName = template.StateName
        task.StateSortId = template.StateSortId
        task.StateType = template.StateType
        task.StateUID = template.StateUID
        SetStateGrouping(task)
    End Sub


End Class
End Namespace
