' Reads customer-project tasks through a context factory and writes edited tasks back to the
' database. Each public read or save creates its own context from the factory and disposes it.
' Reads filter tasks by project and an optional query, then number them into a tree-shaped
' InternalSort order through SetTaskInternalSort and SetSubTaskSort. Edits are tracked in memory:
' callers register tasks with MarkAsChanged, and SaveChanges copies their fields onto the matching
' stored Tasks entities, commits, and then empties that set, which is the only state kept between
' calls.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports ExtensionMethods

Namespace Solrotro

    Partial Public Class CustomerProjectTasksRepository
        Implements Models.Solrotro.ICustomerProjectTasksRepository

        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        ''' <summary>
        ''' Pending edits collected by MarkAsChanged; they stay here until ClearChanges runs, which
        ''' SaveChanges does only after a successful commit.
        ''' </summary>
        Private _changedTasks As New HashSet(Of Models.Solrotro.ProjectTaskData)

        Public Sub New(ContextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
            _contextFactory = ContextFactory
        End Sub

        Public Function GetTasks(projectUIDs As IEnumerable(Of Guid),
                                 Optional query As Models.Repositories.IQuery(Of Models.Solrotro.ProjectTaskData) = Nothing,
                                 Optional bucketSetUID As Guid? = Nothing,
                                 Optional loadSubTasks As Boolean = True,
                                 Optional sortSubTasks As Boolean = True) As IEnumerable(Of Models.Solrotro.ProjectTaskData) Implements Models.Solrotro.ICustomerProjectTasksRepository.GetTasks
            ' The context lives only for this call, so the query runs inside the Using and ToList
            ' materializes the results before disposal.
            Using db As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke
                db.SetAsReadOnly()
                db.Database.Connection.Open()

                Dim stmt As List(Of Models.Solrotro.ProjectTaskData)
                If query Is Nothing Then
                    stmt = (From s In GetTasks(db, bucketSetUID, loadSubTasks, True)
                            Where projectUIDs.Contains(s.CustomerProjectUID)).ToList
                Else
                    ' The caller's query is applied after the project filter, as an extra Where on
                    ' the same query.
                    stmt = (From s In GetTasks(db, bucketSetUID, loadSubTasks, True)
                            Where projectUIDs.Contains(s.CustomerProjectUID)).Where(query.AsExpression).ToList
                End If

                If sortSubTasks Then
                    ' The sorted list holds the same task objects as stmt, so stmt is returned in
                    ' its original order but carries the new InternalSort values. Roots and
                    ' siblings are numbered in this order: existing InternalSort, then SortPrefix,
                    ' SortID and Priority.
                    SetTaskInternalSort((From s In stmt
                                         Order By s.InternalSort, s.SortPrefix, s.SortID, s.Priority).ToList)
                End If

                Return stmt
            End Using
        End Function

        Public Function GetTask(taskId As Guid,
                                Optional bucketSetUID As Guid? = Nothing,
                                Optional internalSort As Integer = 0) As Models.Solrotro.ProjectTaskData Implements Models.Solrotro.ICustomerProjectTasksRepository.GetTask
            Using db As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke
                db.SetAsReadOnly()
                db.Database.Connection.Open()

                Dim task = (From s In GetTasks(db, bucketSetUID, True, False)
                            Where s.TaskUID = taskId).FirstOrDefault
                ' No numbering pass runs here, so the caller's internalSort (default 0) is written
                ' onto the loaded task.
                If task IsNot Nothing Then task.InternalSort = internalSort
                Return task

            End Using
        End Function

        Public Sub SetTaskInternalSort(tasks As List(Of Models.Solrotro.ProjectTaskData)) Implements Models.Solrotro.ICustomerProjectTasksRepository.SetTaskInternalSort
            Dim runningSort As Integer = 1
            For Each Task In (From s In tasks Where s.ParentTaskUID Is Nothing)
                Task.InternalSort = runningSort
                ' The parentheses pass a copy, so subtask numbering does not move the root
                ' counter. Roots get 1, 1001, 2001, and so on. Under root 1, child A gets 11, A's
                ' child gets 21, and A's next sibling gets 31.
                SetSubTaskSort(tasks, Task.TaskUID, (runningSort))
                runningSort += 1000
            Next
        End Sub

        Private Sub SetSubTaskSort(tasks As List(Of Models.Solrotro.ProjectTaskData), parentId As Guid, ByRef runningSort As Integer)

            ' runningSort is passed by reference, so a subtask's own subtasks are numbered before
            ' its next sibling.
            For Each Task In (From s In tasks Where s.ParentTaskUID IsNot Nothing AndAlso s.ParentTaskUID.Value = parentId)
                runningSort += 10
                Task.InternalSort = runningSort
                SetSubTaskSort(tasks, Task.TaskUID, runningSort)
            Next

        End Sub

        Public Sub MarkAsChanged(task As Models.Solrotro.ProjectTaskData) Implements Models.Solrotro.ICustomerProjectTasksRepository.MarkAsChanged
            If task Is Nothing Then Exit Sub
            ' A task that is already in the set is not added again.
            If _changedTasks.Contains(task) = False Then _changedTasks.Add(task)
        End Sub

        Public Sub SaveChanges() Implements Models.Solrotro.ICustomerProjectTasksRepository.SaveChanges
            Using db As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke
                db.Database.Connection.Open()

                ' The tracked changes are copied onto entities before the single commit. If
                ' db.SaveChanges throws, ClearChanges is skipped and the pending tasks remain.
                SaveChanges(db)
                db.SaveChanges()
                ClearChanges()

            End Using
        End Sub

        Public Sub ClearChanges() Implements Models.Solrotro.ICustomerProjectTasksRepository.ClearChanges
            _changedTasks.Clear()
        End Sub

        ''' <summary>
        ''' Copies the changes into a context the caller supplies; the caller must commit it, and
        ''' the pending set is not cleared here.
        ''' </summary>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            If _changedTasks.Count > 0 Then SaveChangedTasks(context)
        End Sub

        Private Sub SaveChangedTasks(context As Lorvator.DataModels.HumanResources.Entities)
            Dim ids = (From s In _changedTasks Select s.TaskUID)
            ' Only the entities for changed tasks are loaded, keyed by TaskUID for lookup in the
            ' loop below.
            Dim tasks = (From s In context.TasksSet Where ids.Contains(s.TaskUID) Select s).ToDictionary(Function(x) x.TaskUID, Function(s) s)
            Dim dbTask As Lorvator.DataModels.HumanResources.Tasks = Nothing

            For Each Task As Models.Solrotro.ProjectTaskData In _changedTasks
                ' A changed task with no stored row is skipped; nothing is inserted.
                If tasks.TryGetValue(Task.TaskUID, dbTask) Then
                    With dbTask
                        .Titel = Task.Name
                        .Text = Task.Text
                        ' An empty or missing SortPrefix is stored as Nothing rather than as an
                        ' empty string.
                        .IdPrefix = If(Task.SortPrefix Is Nothing OrElse Task.SortPrefix = "", Nothing, Task.SortPrefix)
                        .Id = Task.SortID
                        .Prio = Task.Priority
                        .Farbe = Task.Color
                        .Markierung = Task.Marker
                        .BearbeiterTeamUID = Task.TeamUID
                        .BearbeiterUID = Task.EditorUID
                        .StatusUID = Task.StateUID
                        .SprintUID = Task.SprintUID
                        .TypUID = Task.TypeUID
                        .KundeUID = Task.CustomerUID
                        .EventUID = Task.EventUID
                        .BetriebUID = Task.BusinessUID
                        .AbteilungUID = Task.DepartmentUID
                        .KundenprojektUID = Task.CustomerProjectUID
                        .ParentTaskUID = Task.ParentTaskUID
                    End With
                End If
            Next
        End Sub

    End Class

End Namespace
