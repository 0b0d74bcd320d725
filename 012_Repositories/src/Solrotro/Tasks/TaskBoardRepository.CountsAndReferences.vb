' Computes per-task aggregates and groups a board's tasks by the records they link to. The three
' count functions each filter one entity set to the given task ids, group the rows by task id and
' turn the groups into a dictionary keyed by task id. A task with no matching rows gets no key at
' all rather than a zero entry. The reference function walks the loaded tasks once and sorts their
' optional links into id and task collections.
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro.Tasks
Imports Models.TimeManagement
Imports Repositories.TimeManagement
Imports HumanResourcesEnums
Imports Repositories.Customers
Imports Repositories.Solrotro.Sprints
Imports Repositories.Solrotro.Goals
Imports Models.TaskManagement
Imports Repositories.TaskManagement
Imports ViewModels.Solrotro.Tasks
Imports ExtensionMethods

Namespace Solrotro.Tasks

    Partial Public Class TaskBoardRepository
        Inherits ListTaskRepository
        Implements ITaskBoardRepository

        ''' <summary>
        ''' Returns a tuple of (Total, Completed) per task, counted over items of task-checklist
        ''' lists linked to that task; for example, three items with one marked Completed give (3,
        ''' 1).
        ''' </summary>
        Private Function GetSimpleListItemCounts(context As Entities, taskIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, Tuple(Of Integer, Integer))
            Return (From listItem In context.SimpleListItemsSet
                    Join list In context.SimpleListsSet
                        On listItem.SimpleListUID Equals list.ListenUID
                    Where list.LinkTyp = SimpleListLinkTypen.Aufgabe AndAlso taskIds.Contains(list.LinkUID) AndAlso list.TreeTyp = SimpleListTyp.TaskChecklists
                    Select New With {
                        .TaskUID = list.LinkUID,
                        .State = listItem.Status
                    }).GroupBy(Function(x) x.TaskUID,
                             Function(TaskUID, state) New With {
                                .TaskUID = TaskUID,
                                .Total = state.Count(),
                                .Completed = state.Where(Function(g) g.State = SimpleListItemStatus.Completed).Count()
                             }).AsEnumerable() _
                    .ToDictionary(Function(x) x.TaskUID, Function(x) Tuple.Create(x.Total, x.Completed))
        End Function

        ''' <summary>
        ''' Counts the notes linked to each task; the grouping runs in the query, and AsEnumerable
        ''' comes only before ToDictionary, so the dictionary is built in memory from the grouped
        ''' results.
        ''' </summary>
        Private Function GetNoteCounts(context As Entities, taskIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, Integer)
            Return (From note In context.NotizenSet
                    Where note.LinkTyp = NotizenLinkTypen.Aufgaben AndAlso taskIds.Contains(note.LinkUID)
                    Select note.LinkUID) _
                    .GroupBy( _
                        Function(taskId) taskId,
                        Function(taskId, x) New With {.taskId = taskId, .Count = x.Count}).AsEnumerable() _
                    .ToDictionary(Function(x) x.taskId,
                                  Function(x) x.Count)
        End Function

        ''' <summary>
        ''' Counts tasks of the Feed kind whose predecessor is one of the given tasks; the HasValue
        ''' check excludes rows without a predecessor before .Value is read.
        ''' </summary>
        Private Function GetFeedCounts(context As Entities, taskIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, Integer)
            Return (From feed In context.TasksSet
                    Where feed.Art = TaskArten.Feed AndAlso feed.VorgängerUID.HasValue AndAlso taskIds.Contains(feed.VorgängerUID.Value)
                    Select feed.VorgängerUID.Value) _
                    .GroupBy( _
                        Function(taskId) taskId,
                        Function(taskId, x) New With {.taskId = taskId, .Count = x.Count}).AsEnumerable() _
                    .ToDictionary(Function(x) x.taskId,
                                  Function(x) x.Count)
        End Function

        ''' <summary>
        ''' A task is added to every collection whose link it has. One task with both a sprint and a
        ''' goal appears in both task lists and adds an id to each id collection. A task with no
        ''' links adds nothing.
        ''' </summary>
        Private Function GetTasksReferences(tasks As IEnumerable(Of Models.Solrotro.Tasks.BoardTask)) As References
            Dim res As New References
            With res
                For tI = 0 To tasks.Count - 1
                    Dim task = tasks(tI)
                    If task.CustomerProjectId IsNot Nothing Then
                        .CustomerProjectIds.Add(task.CustomerProjectId.Value)
                        .TasksWithCustomerProject.Add(task)
                    End If
                    If task.SprintUID IsNot Nothing Then
                        .SprintIds.Add(task.SprintUID.Value)
                        .TasksWithSprint.Add(task)
                    End If
                    If task.GoalId IsNot Nothing Then
                        .GoalIds.Add(task.GoalId.Value)
                        .TasksWithGoal.Add(task)
                    End If
                    If task.ChapterId IsNot Nothing Then
                        .ChapterIds.Add(task.ChapterId.Value)
                        .TasksWithChapter.Add(task)
                    End If
                Next
            End With
            Return res
        End Function

    End Class

End Namespace
