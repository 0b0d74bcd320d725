' Places board tasks into the status buckets of a bucket set and computes their display order.
' AssignBucket filters a task list in place, keeping only tasks whose state maps to a bucket of
' the given set and copying that bucket's name, sort id and id onto them. OrderTasks first numbers
' the tasks as trees through SetTaskInternalSort and SetSubTaskSort, which both order siblings
' with GetSortedTasks. It then returns dummy tasks first and the rest by that number, so the
' InternalSort values must be written before sorting.
Imports DynamicInterfaceProxy
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Repositories.TaskManagement
Imports StringMethods

Namespace Solrotro.Tasks
    Partial Public Class TaskBoardRepository
        Inherits ListTaskRepository
        Implements ITaskBoardRepository

        ''' <summary>
        ''' Pairs each kind of reference (customer project, sprint, goal, chapter) with a set of its
        ''' IDs and the list of tasks carrying it; the HashSets drop duplicate IDs.
        ''' </summary>
        Private Class References
            Public Property CustomerProjectIds As New HashSet(Of Guid)
            Public Property SprintIds As New HashSet(Of Guid)
            Public Property GoalIds As New HashSet(Of Guid)
            Public Property ChapterIds As New HashSet(Of Guid)
            Public Property TasksWithCustomerProject As IList(Of BoardTask) = New List(Of BoardTask)
            Public Property TasksWithSprint As IList(Of BoardTask) = New List(Of BoardTask)
            Public Property TasksWithGoal As IList(Of BoardTask) = New List(Of BoardTask)
            Public Property TasksWithChapter As IList(Of BoardTask) = New List(Of BoardTask)
        End Class

        Private Sub AssignBucket(context As Lorvator.DataModels.HumanResources.Entities, tasks As List(Of Models.Solrotro.Tasks.BoardTask), bucketSet As BucketSets)
            'Wenn eine Aufgabe keinen Projektstatus besitzt, kann Sie auf keinen Status in einem Projektboard gesetzt werden
            tasks.RemoveAll(Function(s) s.StateUID Is Nothing)

            Dim allStates = tasks.Select(Function(s) CType(s.StateUID, Guid)).Distinct
            ' Buckets of the given set that link to a task state present in the list, keyed by
            ' that state; ToDictionary throws if two buckets of the set link the same state.
            Dim buckets = context.Buckets.Join(context.BucketSetBuckets, Function(x) x.BucketUID, Function(a) a.BucketUID,
                                               Function(x, a) New With {x, a}).
                                         Where(Function(a) bucketSet.SetUID = a.a.SetUID AndAlso a.x.LinkTyp = ScrumBucketLinkTypen.AufgabenStatus AndAlso allStates.Contains(a.x.LinkUID)).
                                         ToDictionary(Function(s) s.x.LinkUID, Function(s) s.x)
            Dim TaskIdsWithoutGroups As New List(Of Guid)
            Dim bucket As Buckets = Nothing
            For Each item In tasks
                If buckets.TryGetValue(item.StateUID.Value, bucket) Then
                    item.GroupName = bucket.Bezeichnung
                    item.GroupSortId = bucket.SortId
                    item.GroupUID = bucket.BucketUID
                Else
                    TaskIdsWithoutGroups.Add(item.TaskUID)
                End If
            Next
            ' Tasks whose state has no bucket in this set leave the caller's list, so every
            ' remaining task carries a group.
            tasks.RemoveAll(Function(s) TaskIdsWithoutGroups.Contains(s.TaskUID))
        End Sub

        Private Sub SetTaskInternalSort(tasks As IEnumerable(Of BoardTask))
            ' Roots get 1, 1001, 2001 and so on, and each root's descendants follow in steps of
            ' 10, so a tree stays within its block of 1000 while it has at most 99 descendants.
            Dim RunningPrio As Integer = 1

            Dim allTaskIds = tasks.Select(Function(s) s.TaskUID)
            ' A task counts as a root when its parent is not in the given collection, so a subtask
            ' whose parent is absent is numbered as a root.
            For Each item In GetSortedTasks(tasks).Where(Function(x) Not allTaskIds.Contains(x.ParentUID))
                item.InternalSort = RunningPrio
                ' The parentheses pass a copy of RunningPrio to the ByRef parameter, so numbering
                ' the subtasks does not shift the next root's value.
                SetSubTaskSort(tasks, item.TaskUID, (RunningPrio))
                RunningPrio = RunningPrio + 1000
            Next
        End Sub

        ''' <summary>
        ''' Depth-first and sharing runningSort by reference: with a root at 1, its first child gets
        ''' 11, that child's child 21, and the root's second child 31.
        ''' </summary>
        Private Sub SetSubTaskSort(tasks As IEnumerable(Of BoardTask), parentId As Guid, ByRef runningSort As Integer)
            For Each subtask In GetSortedTasks(tasks).Where(Function(x) x.ParentUID = parentId)
                runningSort += 10
                subtask.InternalSort = runningSort
                SetSubTaskSort(tasks, subtask.TaskUID, runningSort)
            Next
        End Sub

        Public Function OrderTasks(tasks As IEnumerable(Of BoardTask)) As IEnumerable(Of BoardTask) Implements ITaskBoardRepository.OrderTasks
            SetTaskInternalSort(tasks)
            ' Descending on a Boolean puts dummy tasks before real ones; the result is a deferred
            ' query over the objects numbered above.
            Return tasks.OrderByDescending(Function(x) x.IsDummy).ThenBy(Function(x) x.InternalSort)
        End Function

        ''' <summary>
        ''' Die Sortierung sieht erst Prio, dann IdBasis (Alphabet) vor
        ''' </summary>
        ''' <param name="tasks"></param>
        ''' <returns></returns>
        Private Function GetSortedTasks(tasks As IEnumerable(Of BoardTask)) As List(Of BoardTask)
            ' Highest priority comes first, then prefix, id and creation day break ties; the list
            ' is rebuilt on every call, once per recursion level.
            Return tasks.OrderByDescending(Function(x) x.Priority).
                         ThenBy(Function(x) x.IdPrefix).
                         ThenBy(Function(x) x.Id).
                         ThenBy(Function(x) x.CreationDay).
                         ToList
        End Function

    End Class
End Namespace
