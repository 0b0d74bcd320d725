' Holds the board's task collection and keeps three sets of tasks in step: a full cache of loaded
' tasks, a filtered local cache and the visible items. GetTasksAsync fills the full cache from a
' repository query, rebuilds the local cache, passes it with the dummy and grouping options to
' GetCombinedTasks and returns the sorted result. Add, Remove and Update change the caches and
' visible items one task at a time, reload task filters when the visible set changes, and re-sort.
' Add and Remove also re-point the change observer. Changes reported by the observer are raised
' again as TaskChanged on the dispatcher.
#Region " Imports "
Imports Models
Imports Models.Admin
Imports Models.TELDARA
Imports Models.Common.Collections
Imports Models.Market
Imports Models.ScrumBuckets
Imports Models.TaskManagement
Imports Models.Solrotro.Tasks
Imports Models.Tickets
Imports ViewModels.Services
#End Region
Namespace Solrotro.Tasks
Partial Public Class TaskBoardViewModel
    Inherits AutoSaveViewModelBase
    Partial Public Class TasksStorage
        Inherits ObservableCollection(Of BoardTask)
        Implements IDisposable

#Region " Variables"
#End Region

#Region " Dummies "
        ''' <summary>
        ''' Builds one dummy per distinct GroupUID in tasks, carrying that group's name and sort id,
        ''' with TaskUID empty and InternalSort 0. Each new dummy is inserted at the front, so tasks
        ''' in groups A, B, A yield dummies in the order B, A. A Nothing GroupUID counts as a group
        ''' of its own. Null or empty input gives an empty array.
        ''' </summary>
        Private Function GetTaskGroupDummies(tasks As IEnumerable(Of BoardTask)) As IEnumerable(Of BoardTask)
            If tasks Is Nothing OrElse tasks.Count = 0 Then Return {}
            Dim knownGroups = New HashSet(Of Guid?)
            Dim dummies As New List(Of BoardTask)
            For Each task In tasks
                'dont add dummy if we already added one
                If knownGroups.Contains(task.GroupUID) Then Continue For
                dummies.Insert(0, New BoardTask With {
                    .IsDummy = True,
                    .TaskUID = Guid.Empty,
                    .InternalSort = 0,
                    .GroupName = task.GroupName,
                    .GroupUID = task.GroupUID,
                    .GroupSortId = task.GroupSortId
                })
                knownGroups.Add(task.GroupUID)
            Next
            Return dummies
        End Function
        ''' <summary>
        ''' Works like the group dummies but takes its data from _getBuckets. It makes one dummy per
        ''' distinct LinkUID, named and sorted from that bucket, in reverse order of first
        ''' appearance. An empty bucket list yields no dummies.
        ''' </summary>
        Private Function GetBucketDummies() As IEnumerable(Of BoardTask)
            Dim buckets = _getBuckets.Invoke()
            If buckets Is Nothing OrElse buckets.Count = 0 Then Return {}
            Dim knownBuckets = New HashSet(Of Guid)
            Dim dummies As New List(Of BoardTask)
            For Each bucket In buckets
                'dont add dummy if we already added one
                If knownBuckets.Contains(bucket.LinkUID) Then Continue For
                dummies.Insert(0, New BoardTask With {
                    .IsDummy = True,
                    .TaskUID = Guid.Empty,
                    .InternalSort = 0,
                    .GroupName = bucket.Name,
                    .GroupUID = bucket.LinkUID,
                    .GroupSortId = bucket.SortID
                })
                knownBuckets.Add(bucket.LinkUID)
            Next
            Return dummies
        End Function
#End Region

#Region " Bucket "
        ''' <summary>
        ''' Assigns each task its bucket, then drops every task that matched none. Removal is by
        ''' TaskUID, so any other entry sharing that TaskUID goes too. With no buckets at all,
        ''' AssignBucketToTask fails for each task and the list ends up empty. Buckets are fetched
        ''' once here and passed down; if that fetch returns Nothing, each AssignBucketToTask call
        ''' falls back to its own fetch.
        ''' </summary>
        Private Sub AssignBucketsToTasks(tasks As List(Of BoardTask))
            If tasks Is Nothing OrElse tasks.Count = 0 Then Exit Sub
            Dim buckets = _getBuckets?.Invoke()
            Dim noBuckets = buckets Is Nothing OrElse buckets.Count = 0
            Dim noBucketFoundTasks = New List(Of Guid)
            For Each task In tasks
                If AssignBucketToTask(task, buckets) Then
                    Continue For
                End If
                noBucketFoundTasks.Add(task.TaskUID)
            Next
            tasks.RemoveAll(Function(s) noBucketFoundTasks.Contains(s.TaskUID))
        End Sub
        ''' <summary>
        ''' Matches the task's StateUID against each bucket's LinkUID and copies the first match's
        ''' Name, SortID and LinkUID into the group fields, then returns True. Buckets come from the
        ''' argument, else from _getBuckets, else an empty array. With no StateUID or no match, the
        ''' group fields are cleared (empty name, sort -1, GroupUID Nothing) and the function
        ''' returns False. A Nothing item returns False and nothing is changed.
        ''' </summary>
        Private Function AssignBucketToTask(item As BoardTask, Optional _buckets As IEnumerable(Of Bucket) = Nothing) As Boolean
            If item Is Nothing Then Return False
            Dim buckets = If(_buckets,
                If(_getBuckets?.Invoke(),
                    New Bucket() {}))
            Dim usingBuckets = buckets IsNot Nothing AndAlso buckets.Count <> 0
            Dim matchingBucket = If(usingBuckets, buckets.FirstOrDefault(Function(s) If(item.StateUID.HasValue, s.LinkUID = item.StateUID.Value, False)), Nothing)
            If matchingBucket IsNot Nothing AndAlso item.StateUID.HasValue Then
                item.GroupName = matchingBucket.Name
                item.GroupSortId = matchingBucket.SortID
                item.GroupUID = matchingBucket.LinkUID
                Return True
            Else
                item.GroupName = String.Empty
                item.GroupSortId = -1
                item.GroupUID = Nothing
                Return False
            End If
        End Function
#End Region

#Region " Collection "
        ''' <summary>
        ''' Every added task goes into the global cache, but it becomes visible (local cache and
        ''' collection) only when QueryTask accepts it. Bucket assignment runs before that check.
        ''' Sorting and observer re-pointing happen either way. Because this method is Shadows, it
        ''' runs only when called through a TasksStorage reference; calls through a base-class
        ''' reference reach the base Add and skip the caches.
        ''' </summary>
        Public Shadows Sub Add(item As BoardTask)
            If CurrentlyUsingBuckets Then
                AssignBucketToTask(item)
            End If
            _globalCache?.Add(item)
            'check if we currently have the filters applied for this tasks criteria and add if we do
            If QueryTask(item, True) Then
                _localCache?.Add(item)
                MyBase.Add(item)
                TryReloadTaskFilters()
            End If
            SortTasks()
            _observer?.SetItemsToObserve(Me.Items)
        End Sub
        Public Overloads Sub AddRange(items As IEnumerable(Of BoardTask))
            MyBase.AddRange(items)
            SortTasks()
            ' Here the observer is re-pointed at the whole collection, and no bucket assignment or
            ' cache update is done.
            _observer?.SetItemsToObserve(Me.Items)
        End Sub
        ''' <summary>
        ''' Removes the item from both caches and from the collection. Filters reload only if the
        ''' base Remove actually found the item.
        ''' </summary>
        Public Shadows Sub Remove(item As BoardTask)
            'don't try to remove dummies
            If _dummyCache.Contains(item) Then Exit Sub
            _globalCache?.Remove(item)
            _localCache?.Remove(item)
            If MyBase.Remove(item) Then
                TryReloadTaskFilters()
            End If
            SortTasks()
            _observer?.SetItemsToObserve(Me.Items)
        End Sub
        ''' <summary>
        ''' Re-applies bucket assignment and re-sorts in place without adding or removing items. A
        ''' task that QueryTask no longer accepts stays in the collection and is only re-sorted.
        ''' </summary>
        Public Sub Update(item As BoardTask, Optional updateFilter As Boolean = False)
            'don't try to update dummies
            If _dummyCache.Contains(item) Then Exit Sub
            If CurrentlyUsingBuckets Then
                AssignBucketToTask(item)
            End If
            If QueryTask(item, True) Then
                'single task was updated and still matches query so we don't need to reload all tasks, just reload filters if needed
                If updateFilter Then TryReloadTaskFilters()
            End If
            SortTasks()
        End Sub
#End Region

#Region " Observer "
        Private Property Observer As IObserver(Of BoardTask)
            Get
                Return _observer
            End Get
            Set(value As IObserver(Of BoardTask))
                ' The Object.Equals guard stops a re-set of the same observer from disposing it or
                ' hooking a second handler. The old observer is disposed and unhooked before the
                ' new one is hooked, so only one observer feeds HandleObserverItemChanged.
                If Not Object.Equals(_observer, value) Then
                    If _observer IsNot Nothing Then
                        _observer.Dispose()
                        RemoveHandler _observer.ItemChanged, AddressOf HandleObserverItemChanged
                    End If
                    _observer = value
                    If _observer IsNot Nothing Then
                        AddHandler _observer.ItemChanged, AddressOf HandleObserverItemChanged
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raises the observer's change again as TaskChanged, with the same item, items and change
        ''' type. Dispatcher.Invoke makes this run synchronously on the dispatcher's thread. Without
        ''' a dispatcher, or for any other change type, nothing is raised.
        ''' </summary>
        Private Sub HandleObserverItemChanged(sender As Object, e As ItemChangedEventArgs(Of BoardTask))
            If _dispatcher Is Nothing Then Exit Sub
            Select Case e.ChangeType
                Case ChangeType.Add
                    _dispatcher.Invoke(Sub()
                                           RaiseEvent TaskChanged(Me, New TaskChangedEventArgs(e.Item, e.Items, ChangeType.Add))
                                       End Sub)
                Case ChangeType.Remove
                    _dispatcher.Invoke(Sub()
                                           RaiseEvent TaskChanged(Me, New TaskChangedEventArgs(e.Item, e.Items, ChangeType.Remove))
                                       End Sub)
                Case ChangeType.Edit
                    _dispatcher.Invoke(Sub()
                                           RaiseEvent TaskChanged(Me, New TaskChangedEventArgs(e.Item, e.Items, ChangeType.Edit))
                                       End Sub)
                Case Else
                    Exit Sub
            End Select
        End Sub
        ''' <summary>
        ''' Sets a plain flag rather than a counter, so nested Begin, Begin, End calls leave local
        ''' edit mode off after the first End.
        ''' </summary>
        Public Sub BeginLocalEdit()
            _localEditMode = True
        End Sub
        Public Sub EndLocalEdit()
            _localEditMode = False
        End Sub
#End Region

#Region " Reporting Observer "
        ''' <summary>
        ''' Picks the repository observer for the selection mode (sprints, customers, teams or
        ''' people), scoped to the view, the selected ids and the current user's employment id.
        ''' Returns Nothing when the view, mode or ids are missing, when the employment id can't be
        ''' read, or when the mode is none of the four.
        ''' </summary>
        Private Function GetTasksObserver(view As SmartView,
        Optional selectionMode As TaskSelectionListContents? = Nothing,
        Optional selectionItemIds As IEnumerable(Of Guid) = Nothing) As IObserver(Of BoardTask)
            Dim userEmployeeId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
            If view Is Nothing OrElse userEmployeeId Is Nothing OrElse selectionMode Is Nothing OrElse selectionItemIds Is Nothing Then Return Nothing
            Dim myUserID = userEmployeeId.Value
            Select Case selectionMode
                Case TaskSelectionListContents.Sprints
                    Return _repository.GetSprintTaskObserver(selectionItemIds, view, myUserID)
                Case TaskSelectionListContents.Customers
                    Return _repository.GetCustomerProjectTasksObserver(selectionItemIds, view, myUserID)
                Case TaskSelectionListContents.Teams
                    Return _repository.GetTeamTasksObserver(selectionItemIds, view, myUserID)
                Case TaskSelectionListContents.People
                    Return _repository.GetEmploymentViewTasksObserver(selectionItemIds, view, myUserID)
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region " IDisposable "
        Public ReadOnly Property SmartView As SmartView
            Get
                Return _smartView
            End Get
        End Property
        ''' <summary>
        ''' Disposes the current observer and unhooks its handler, so it no longer raises
        ''' TaskChanged through this collection.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _observer IsNot Nothing Then
                _observer.Dispose()
                RemoveHandler _observer.ItemChanged, AddressOf HandleObserverItemChanged
            End If
        End Sub
#End Region

#Region " Loading "
        ''' <summary>
        ''' As an Async Sub, this returns at the first pending await, so callers go on (for example
        ''' into SortTasks) before the loader finishes, and they cannot await it or catch its
        ''' errors. The loader receives Me.Items, the collection's own inner list.
        ''' </summary>
        Private Async Sub TryReloadTaskFilters()
            Await _loadTaskFilters.Invoke(Me.Items)
        End Sub
        Private Async Function FillGlobalCacheAsync(view As SmartView,
        Optional selectionMode As TaskSelectionListContents? = Nothing,
        Optional selectionItemIds As IEnumerable(Of Guid) = Nothing) As Task
            ' GetTasksCache and its ToList run inside a task started with Task.Factory.StartNew,
            ' so the query is materialised there. _globalCache is replaced only after that task
            ' completes.
            _globalCache = Await Task.Factory.StartNew(Function() GetTasksCache(view, selectionMode, selectionItemIds).ToList())
        End Function
        Public Async Function GetTasksAsync(smartView As SmartView,
        Optional selectionMode As TaskSelectionListContents? = Nothing,
        Optional selectionItemIds As IEnumerable(Of Guid) = Nothing,
        Optional fillCache As Boolean = False,
        Optional fillDummies As Boolean = True,
        Optional useFilter As Boolean = True) As Task(Of ObservableCollection(Of BoardTask))
            ' The full cache is queried only when it is empty or fillCache is True. Otherwise
            ' selectionMode and selectionItemIds are ignored and the existing cache is reused, so
            ' a changed selection needs fillCache True.
            If _globalCache Is Nothing OrElse fillCache Then
                Await FillGlobalCacheAsync(smartView, selectionMode, selectionItemIds)
            End If
            ' The local cache is rebuilt from the global cache on every call, even when the global
            ' cache was reused.
            _localCache = GetLocalTasksFromCache(useFilter).ToList()
            ' Bucket grouping applies only when the view is not Nothing and its TaskGrouping is
            ' Buckets. A Nothing view takes the non-bucket path.
            Dim groupByBuckets As Boolean = smartView IsNot Nothing AndAlso smartView.TaskGrouping = TaskGroupings.Buckets
            Dim combinedTasks = GetCombinedTasks(_localCache.ToList(), fillDummies, groupByBuckets)
            Return GetSortedTasks(combinedTasks)
        End Function
#End Region

    End Class

End Class
End Namespace
