' Fills in the names and sort ids that board tasks show for their customer project, sprint, goal,
' chapter and state, then gives each task a group name, sort id and id for the grouping the view
' selects. SetMissingTaskGroupingInformation loads each kind of referenced record once, keyed by
' id, and copies the values onto the tasks. SetTaskGrouping copies one kind's fields into the
' group fields, so those fields must already be filled for groups to carry names. CorrectSorts
' then renumbers group sort ids from zero.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models.Enums
Imports Models.TaskManagement
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Repositories.TaskManagement
Imports Repositories.Roadmaps.Chapters
Imports Repositories.Roadmaps.Goals
Imports Lorvator.DataModels.HumanResources
Namespace Solrotro.Tasks
Partial Public Class TaskBoardRepository
    Inherits ListTaskRepository
    Implements ITaskBoardRepository

#Region "Private Methods"
    ''' <summary>
    ''' The task lists and id sets come from GetTasksReferences, so each kind costs one query for
    ''' all tasks rather than one per task.
    ''' </summary>
    Private Sub SetMissingTaskGroupingInformation(context As Entities, tasks As IEnumerable(Of BoardTask))
        Dim references As References = GetTasksReferences(tasks)

        Dim customerProjects As Dictionary(Of Guid, (Name As String, SortId As Integer)) = GetCustomerProjects(context, references.CustomerProjectIds)
        Dim sprints As Dictionary(Of Guid, (Name As String, SortId As Integer)) = GetSprints(context, references.SprintIds)
        Dim goals As Dictionary(Of Guid, GoalsRepository.GoalData) = GoalsRepository.GetGoalData(context, references.GoalIds)
        Dim chapters As Dictionary(Of Guid, ChaptersRepository.ChapterData) = ChaptersRepository.GetChapterData(context, references.ChapterIds)

        ' The setters index the dictionaries directly, so every task in a list must have its id
        ' loaded; a missing id throws KeyNotFoundException.
        SetCustomerProjects(references.TasksWithCustomerProject, customerProjects)
        SetSprints(references.TasksWithSprint, sprints)
        SetGoals(references.TasksWithGoal, goals)
        SetChapters(references.TasksWithChapter, chapters)
        ' States get their own pass over all tasks, which tolerates tasks without a state or with
        ' an unknown one.
        SetStates(context, tasks)
    End Sub

    ''' <summary>
    ''' The name and sort id of each task's state, which its state column shows and is ordered by.
    ''' </summary>
    Private Sub SetStates(context As Entities, tasks As IEnumerable(Of BoardTask))
        ' A distinct in-memory list lets Entity Framework turn Contains into a single IN filter.
        Dim ids = tasks.Where(Function(t) t.StateUID.HasValue).Select(Function(t) t.StateUID.Value).Distinct.ToList
        Dim states = context.StatuswerteSet.Where(Function(s) ids.Contains(s.StatusUID)).ToDictionary(Function(s) s.StatusUID)
        Dim state As Statuswerte = Nothing
        For Each task In tasks
            ' A task whose state id is absent or not found keeps its current StateName and
            ' StateSortId.
            If task.StateUID.HasValue AndAlso states.TryGetValue(task.StateUID.Value, state) Then
                task.StateName = state.Bezeichnung
                task.StateSortId = state.SortId
            End If
        Next
    End Sub

    Private Function GetCustomerProjects(context As Entities, ids As IEnumerable(Of Guid)) As Dictionary(Of Guid, (Name As String, SortId As Integer))
        ' The project's Kürzel serves as the name shown for its group.
        Dim preResults = (From project In context.KundenprojekteSet Where ids.Contains(project.KundenprojektUID)).ToList
        Return preResults.ToDictionary(Function(customerProject) customerProject.KundenprojektUID,
                                             Function(customerProject) (customerProject.Kürzel, customerProject.SortId))
    End Function

    Private Function GetSprints(context As Entities, ids As IEnumerable(Of Guid)) As Dictionary(Of Guid, (Name As String, SortId As Integer))
        Dim preResults = (From sprint In context.SprintsSet Where ids.Contains(sprint.SprintUID)).ToList
        Return preResults.ToDictionary(Function(sprint) sprint.SprintUID,
                                       Function(sprint) (sprint.Bezeichnung, sprint.SortId))

    End Function

    Private Sub SetCustomerProjects(tasks As IEnumerable(Of BoardTask), projects As Dictionary(Of Guid, (Name As String, SortId As Integer)))
        For Each task In tasks
            ' Value throws if the task has no project id, so only tasks listed as having one may
            ' be passed.
            Dim project = projects(task.CustomerProjectId.Value)
            task.CustomerProjectName = project.Name
            task.CustomerProjectSortId = project.SortId
        Next
    End Sub

    Private Sub SetSprints(tasks As IEnumerable(Of BoardTask), sprints As Dictionary(Of Guid, (Name As String, SortId As Integer)))
        For Each task In tasks
            Dim sprint = sprints(task.SprintUID.Value)
            task.SprintName = sprint.Name
            task.SprintSortId = sprint.SortId
        Next
    End Sub

    Private Sub SetGoals(tasks As IEnumerable(Of BoardTask), goals As Dictionary(Of Guid, GoalsRepository.GoalData))
        For Each task In tasks
            ' Goals give only a name; goal grouping therefore sets no GroupSortId.
            Dim goal = goals(task.GoalId.Value)
            task.GoalName = goal.Name
        Next
    End Sub

    Private Sub SetChapters(tasks As IEnumerable(Of BoardTask), chapters As Dictionary(Of Guid, ChaptersRepository.ChapterData))
        For Each task In tasks
            Dim chapter = chapters(task.ChapterId.Value)
            task.ChapterName = chapter.Name
        Next
    End Sub

    ''' <summary>
    ''' Renumbers group sort ids densely in order of their current values. Example: groups A (10), B
    ''' (3) and C (10) become B=0, A=1, C=2, with the tie between A and C kept in input order, since
    ''' LINQ's Order By is stable.
    ''' </summary>
    Private Sub CorrectSorts(tasks As IEnumerable(Of BoardTask))
        Dim groups As New Dictionary(Of Guid, Integer)
        For Each task In From t In tasks Where t.GroupUID.HasValue Order By t.GroupSortId
            ' When tasks of one group carry different sort ids, the smallest one places the group,
            ' because it is met first.
            If Not groups.ContainsKey(task.GroupUID.Value) Then
                groups.Add(task.GroupUID.Value, task.GroupSortId)
            End If
        Next

        Dim currentSortId As Integer = 0
        Dim correctSort As New Dictionary(Of Guid, Integer)
        For Each item In groups
            correctSort.Add(item.Key, currentSortId)
            currentSortId += 1
        Next

        ' Tasks without a GroupUID are left untouched and take no place in the numbering.
        For Each t In tasks
            If t.GroupUID.HasValue AndAlso correctSort.ContainsKey(t.GroupUID.Value) Then
                t.GroupSortId = correctSort(t.GroupUID.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' If TaskGrouping matches no case, the group fields stay as they were, though CorrectSorts
    ''' still renumbers any existing group ids.
    ''' </summary>
    Private Sub SetTaskGrouping(tasks As IEnumerable(Of BoardTask), view As SmartView)
        For Each t In tasks
            Select Case view.TaskGrouping
                Case TaskGroupings.CustomerProject : SetCustomerProjectGrouping(t)
                Case TaskGroupings.Editor : SetEditorGrouping(t)
                Case TaskGroupings.Sprint : SetSprintGrouping(t)
                Case TaskGroupings.State : SetStateGrouping(t)
                Case TaskGroupings.Typ : SetTypGrouping(t)
                Case TaskGroupings.Goal : SetGoalGrouping(t)
                Case TaskGroupings.Chapter : SetChapterGrouping(t)
            End Select
        Next

        ' Runs after every task has its group fields, since the numbering needs all groups at
        ' once.
        CorrectSorts(tasks)
    End Sub

    Private Sub SetCustomerProjectGrouping(task As BoardTask)
        task.GroupName = task.CustomerProjectName
        task.GroupSortId = task.CustomerProjectSortId
        ' A task without a project gets a null GroupUID, so CorrectSorts skips it.
        task.GroupUID = task.CustomerProjectId
    End Sub

    ''' <summary>
    ''' No GroupSortId is set, so editor groups are ordered by whatever value the task already held,
    ''' with ties in input order.
    ''' </summary>
    Private Sub SetEditorGrouping(task As BoardTask)
        task.GroupName = task.EditorName
        task.GroupUID = task.EditorUID
    End Sub

    Private Sub SetSprintGrouping(task As BoardTask)
        task.GroupName = task.SprintName
        task.GroupSortId = task.SprintSortId
        task.GroupUID = task.SprintUID
    End Sub

    Private Sub SetStateGrouping(task As BoardTask)
        task.GroupName = task.StateName
        task.GroupSortId = task.StateSortId
        task.GroupUID = task.StateUID
    End Sub

    Private Sub SetTypGrouping(task As BoardTask)
        task.GroupName = task.TypeName
        task.GroupSortId = task.TypeSortId
        task.GroupUID = task.TypeUID
    End Sub

    ''' <summary>
    ''' Like editor grouping, goal and chapter grouping leave GroupSortId unchanged before
    ''' CorrectSorts orders by it.
    ''' </summary>
    Private Sub SetGoalGrouping(task As BoardTask)
        task.GroupName = task.GoalName
        task.GroupUID = task.GoalId
    End Sub

    Private Sub SetChapterGrouping(task As BoardTask)
        task.GroupName = task.ChapterName
        task.GroupUID = task.ChapterId
    End Sub

#End Region

End Class
End Namespace
