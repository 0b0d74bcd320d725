Imports Models
Imports Models.ScrumBuckets
Imports Models.Common
Imports Models.Common.Collections
Imports SmartView = Models.TaskManagement.SmartView
Imports Models.TaskManagement
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Models.Feeds
Imports Models.TELDARA

Imports ViewModels.Services
Imports HumanResourcesEnums
Imports ExtensionMethods


Namespace Solrotro.Tasks

Partial Public Class TaskBoardViewModel
    Inherits AutoSaveViewModelBase


#Region "Fields"


#End Region

#Region "Filters & Logic"


    ''' <summary>
    ''' Builds the type filter entries from the distinct type ids of the given tasks.
    ''' </summary>
    Private Function GetTaskTypes(tasks As IEnumerable(Of BoardTask)) As IList(Of Selectable(Of Models.Common.Type))

        ' Count enumerates the sequence once more; an empty or missing input yields an empty list.
        If tasks Is Nothing OrElse tasks.Count = 0 Then
            Return {}
        End If

        '/* get all unique type ids. disctinct and null have to be evaluated upfront to make hash workable */
        Dim typeIds = New HashSet(Of Guid?)(tasks.Select(Function(task) task.TypeUID).Distinct)

        Dim result As New List(Of Selectable(Of Models.Common.Type))

        '/* add empty null entry if necessary */
        If typeIds.Contains(Nothing) Then
            ' Placeholder for tasks without a type: it has no id, carries Guid.Empty and a color
            ' of -1, and starts selected so untyped tasks stay visible.
            result.Add(New Selectable(Of Models.Common.Type) With {
                       .IsSelected = True,
                       .SelectableObjectId = Nothing,
                       .SelectableObject = New Models.Common.Type With {
                            .Color = -1,
                            .Name = _services?.GetLocalizationService?.NoTypeLongName,
                            .Type = TypTypen.Allgemein,
                            .TypeUID = System.Guid.Empty}
                        })
        End If

        ' GetValueOrDefault turns the Nothing id into Guid.Empty, so the repository is also asked
        ' for Guid.Empty whenever the placeholder entry above was added.
        result.AddRange((From t In _repository.Typs.GetTypes((From id In typeIds Select id.GetValueOrDefault))
                         Select New Selectable(Of Models.Common.Type) With {
                             .SelectableObjectId = t.TypeUID,
                             .IsSelected = True,
                             .SelectableObject = t
                         }))

        Return result

    End Function

    Private Function GetTaskMarker(tasks As IEnumerable(Of BoardTask)) As IList(Of Selectable(Of NameValuePair(Of TaskMarkierungen)))

        If tasks Is Nothing OrElse tasks.Count = 0 Then
            Return {}
        End If

        Dim markers = (From task In tasks Select task.Marker).Distinct

        Dim result As New List(Of Selectable(Of NameValuePair(Of TaskMarkierungen)))

        For Each m In markers

            ' Every marker found starts selected, so a fresh filter hides nothing.
            result.Add(New Selectable(Of NameValuePair(Of TaskMarkierungen)) With {
                       .IsSelected = True,
                       .SelectableObject = New NameValuePair(Of TaskMarkierungen) With {
                            .Name = _services?.GetEnumNamesService?.GetName(m),
                            .Value = m
                        }
                      })

        Next

        Return result

    End Function

    Private Function GetTaskPriorities(tasks As IEnumerable(Of BoardTask)) As IList(Of Selectable(Of NameValuePair(Of TaskPrioritäten)))

        If tasks Is Nothing OrElse tasks.Count = 0 Then
            Return {}
        End If

        Dim prios = (From task In tasks Select task.Priority).Distinct

        Dim result As New List(Of Selectable(Of NameValuePair(Of TaskPrioritäten)))

        For Each p In prios

            result.Add(New Selectable(Of NameValuePair(Of TaskPrioritäten)) With {
                       .IsSelected = True,
                       .SelectableObject = New NameValuePair(Of TaskPrioritäten) With {
                            .Name = _services?.GetEnumNamesService?.GetName(p),
                            .Value = p
                        }
                      })

        Next

        ' Highest enum value first; markers, by contrast, keep the order in which they first
        ' appear.
        Return result.OrderByDescending(Function(s) s.SelectableObject.Value).ToList

    End Function

    ''' <summary>
    ''' Combines the selected folders, contexts, editors, types, markers and priorities into one
    ''' predicate; a task must pass all six.
    ''' </summary>
    Private Function GetFiltersQuery() As Func(Of BoardTask, Boolean)

        ' Without filter data every task passes.
        If _filterAvailable = False Then Return Function(s) True

        Dim folderIds = _folders.GetSelectedItemIds
        Dim contextIds = _contexts.GetSelectedItemIds
        Dim editorIds = _editors.GetSelectedItemIds
        Dim typeIds = _types.GetSelectedItemIds
        Dim markers = (From m In _marker.GetSelectedItems Select m.Value)
        Dim prios = (From p In _priorites.GetSelectedItems Select p.Value)

        ' A Nothing id set leaves that property unrestricted, but an empty set rejects every task.
        ' The marker and priority sets are query expressions and never Nothing, so those two
        ' checks always apply and are re-enumerated for each task.
        Return Function(task) (folderIds Is Nothing OrElse folderIds.Contains(task.ProjectUID)) AndAlso
            (contextIds Is Nothing OrElse contextIds.Contains(task.ContextUID)) AndAlso
            (editorIds Is Nothing OrElse editorIds.Contains(If(task.EditorUID, Guid.Empty))) AndAlso
            (typeIds Is Nothing OrElse typeIds.Contains(task.TypeUID)) AndAlso
            (markers Is Nothing OrElse markers.Contains(task.Marker)) AndAlso
            (prios Is Nothing OrElse prios.Contains(task.Priority))

    End Function


#End Region


End Class

Partial Public Class TaskBoardViewModel


#Region "Structures"

    Partial Public Class TasksStorage
        Inherits ObservableCollection(Of BoardTask)
        Implements IDisposable

#Region "Fields"

        Private _dispatcher As IDispatcher
        ''' <summary>
        ''' Only the parameterless constructor sets this to True.
        ''' </summary>
        Private _isEmpty As Boolean = False
        Private _services As Services.IServicesFactory
        Private _repository As ITaskBoardRepository

        ''' <summary>
        ''' All original tasks
        ''' </summary>
        Private _globalCache As List(Of BoardTask)

        ''' <summary>
        ''' Tasks relevant for local storage (selection and filter applied) - enhanced by dummy items
        ''' </summary>
        ''' <remarks>basis for all filter function, stays until explicit reload or reset</remarks>
        Private _localCache As List(Of BoardTask)

        ''' <summary>
        ''' If the global cache items are organized into buckets or grouped by a task property
        ''' we need to create some dummy items as placeholder in the local cache
        ''' (e.g. bucket without tasks, task grouping with no tasks for that space)
        ''' </summary>
        Private _dummyCache As List(Of BoardTask)

        ''' <summary>
        ''' Tech-Debt: The local storage is immediatelly filtered after quering from the database. So we don't have the knowlege
        ''' of the total task count, as we don't remember the original amount. Needed for the App Hub scoring.
        ''' </summary>
        Private _unfilteredTasks As List(Of BoardTask)

        ''' <summary>
        ''' Common way to load this data
        ''' </summary>
        Private _loadTaskFilters As Func(Of IEnumerable(Of BoardTask), Task)

        ''' <summary>
        ''' Determines whether a (bulk) reodering task is in progress, etc.
        ''' Updates are ignored in those cases. This starts with the first setsort call!
        ''' </summary>
        Private _isReordering As Boolean

        ''' <summary>
        ''' Get the selected/unselected items due from the NavigationViewModel/TaskboardViewModel
        ''' </summary>
        Private _getSelectionFilterQuery As Func(Of Func(Of BoardTask, Boolean))

        ''' <summary>
        ''' Get the filter query due to live properties filtering at the TaskboardViewModel
        ''' </summary>
        Private _getFilterQuery As Func(Of Func(Of BoardTask, Boolean))

        ''' <summary>
        ''' Get all buckets assigned to the currently selected smartview
        ''' </summary>
        Private _getBuckets As Func(Of IEnumerable(Of Bucket))

        ''' <summary>
        ''' Interface for (de)registration to changes of the bereich
        ''' </summary>
        Private _observer As Models.TELDARA.IObserver(Of BoardTask)

        ''' <summary>
        ''' Do we want to edit the local storage first before updating the repository
        ''' </summary>
        ''' <remarks>
        ''' Should be the most common case...
        ''' </remarks>
        Private _localEditMode As Boolean

        Public Event TaskChanged As TaskChangedEventHandler

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Marks the storage as empty; no repository or delegates are set, so loading methods
        ''' cannot be used on this instance.
        ''' </summary>
        Public Sub New()
            _isEmpty = True
        End Sub

        Public Sub New(repository As ITaskBoardRepository,
                       getSelectionFilterQuery As Func(Of Func(Of BoardTask, Boolean)),
                       getFilterQuery As Func(Of Func(Of BoardTask, Boolean)),
                       getBuckets As Func(Of IEnumerable(Of Bucket)),
                       loadTaskFilters As Func(Of IEnumerable(Of BoardTask), Task),
                       dispatcher As IDispatcher,
                       Optional services As Services.IServicesFactory = Nothing)

            ' Dispatcher and services are not checked; services may be Nothing, which makes
            ' GetTasksCache return nothing.
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If getSelectionFilterQuery Is Nothing Then Throw New ArgumentNullException(NameOf(getSelectionFilterQuery))
            If getFilterQuery Is Nothing Then Throw New ArgumentNullException(NameOf(getFilterQuery))
            If getBuckets Is Nothing Then Throw New ArgumentNullException(NameOf(getBuckets))
            If loadTaskFilters Is Nothing Then Throw New ArgumentNullException(NameOf(loadTaskFilters))

            _repository = repository
            _services = services
            _dispatcher = dispatcher
            _getSelectionFilterQuery = getSelectionFilterQuery
            _getFilterQuery = getFilterQuery
            _getBuckets = getBuckets
            _loadTaskFilters = loadTaskFilters
        End Sub

#End Region


#Region "Properties"

        Private _smartView As SmartView

        Private _mode As TaskSelectionListContents?

        Private _selectionItems As IEnumerable(Of Guid)

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _isEmpty
            End Get
        End Property

        Public ReadOnly Property GlobalCache As List(Of BoardTask)
            Get
                Return _globalCache
            End Get
        End Property

        Public ReadOnly Property LocalCache As List(Of BoardTask)
            Get
                Return _localCache
            End Get
        End Property

        Public ReadOnly Property HasLocalTasks As Boolean
            Get
                Return _localCache IsNot Nothing AndAlso _localCache.Count > 0
            End Get
        End Property

        Public ReadOnly Property DummyCache As List(Of BoardTask)
            Get
                Return _dummyCache
            End Get
        End Property

        Public ReadOnly Property UnfilteredTasks As List(Of BoardTask)
            Get
                ' Never returns Nothing; before the first filtered load it returns a new empty
                ' list on each call.
                Return If(_unfilteredTasks, New List(Of BoardTask))
            End Get
        End Property

        ''' <summary>
        ''' Loads tasks for the smart view, narrowed to the selected items when a selection mode and
        ''' ids are given.
        ''' </summary>
        Private Function GetTasksCache(smartView As SmartView, Optional selectionMode As TaskSelectionListContents? = Nothing, Optional selectionItemIds As IEnumerable(Of Guid) = Nothing) As IList(Of BoardTask)
            Dim employmentId = _services?.GetEnvironmentProvider?.GetUserEmploymentId
            ' Without services or without a resolved employment id nothing is queried and the
            ' result is empty.
            If smartView Is Nothing OrElse employmentId Is Nothing Then Return {}
            ' A selection query needs both a mode and ids; either one alone is ignored.
            Dim selection = (selectionMode IsNot Nothing AndAlso selectionItemIds IsNot Nothing)
            Dim tasks As IList(Of BoardTask) = Nothing

            If selection = True Then

                Select Case selectionMode
                    Case TaskSelectionListContents.Dealines
                        tasks = _repository.GetSprintTasks(selectionItemIds, smartView, employmentId.Value)

                    Case TaskSelectionListContents.Projects
                        tasks = _repository.GetCustomerProjectTasks(selectionItemIds, smartView, employmentId.Value)

                    Case TaskSelectionListContents.Teams
                        tasks = _repository.GetTeamTasks(selectionItemIds, smartView, employmentId.Value)

                    Case TaskSelectionListContents.Employments
                        tasks = _repository.GetEmploymentViewTasks(selectionItemIds, smartView, employmentId.Value)

                End Select

            End If

            ' Falls back to the whole smart view when there is no selection, when the mode matches
            ' none of the cases above, or when the repository returned Nothing.
            If selection = False OrElse tasks Is Nothing Then
                'If something goes wrong, we will query the SmartViewTasks (Eg. the database does not report the expected structure)
                tasks = _repository.GetViewTasks(smartView, employmentId.Value)

            End If

            Return If(tasks, {})
        End Function

        ''' <summary>
        ''' takes the most recently used filter query to figure out if a task is fitting
        ''' </summary>
        Public Function TaskFitsInCurrentFilter(task As BoardTask) As Boolean
            ' Includes the live property filter, not only the selection.
            Return QueryTask(task, True)
        End Function

        ''' <summary>
        ''' Enough for a simple query of a local changed task against the current filter.
        ''' We dont need dummy tasks here as well.
        ''' </summary>
        Private Function QueryTask(task As BoardTask, useFilter As Boolean) As Boolean
            ' A missing task never fits.
            If task Is Nothing Then Return False

            ' The selection predicate runs first; a task it rejects returns False without the live
            ' filter being evaluated.
            Dim containerFilterQuery = _getSelectionFilterQuery.Invoke()
            ' With useFilter False the live-filter getter is not even invoked.
            Dim liveFilterQuery As Func(Of BoardTask, Boolean) = If(useFilter, _getFilterQuery.Invoke, Nothing)

            ' If both getters return Nothing, every non-null task fits.
            Dim fitsIntoFilter As Boolean = True
            If containerFilterQuery IsNot Nothing Then
                fitsIntoFilter = containerFilterQuery.Invoke(task)
                If fitsIntoFilter = False Then
                    Return False
                End If
            End If
            If liveFilterQuery IsNot Nothing Then
                fitsIntoFilter = liveFilterQuery.Invoke(task)
            End If

            Return fitsIntoFilter
        End Function

        ''' <summary>
        ''' Filter the linqable global cache, combine with dummy items
        ''' </summary>
        Private Function GetLocalTasksFromCache(useFilter As Boolean) As IEnumerable(Of BoardTask)
            If _globalCache Is Nothing OrElse _globalCache.Count = 0 Then Return {}

            Dim containerFilterQuery = _getSelectionFilterQuery.Invoke()
            Dim liveFilterQuery As Func(Of BoardTask, Boolean) = If(useFilter, _getFilterQuery.Invoke, Nothing)
            Dim filteredTasks As IEnumerable(Of BoardTask) = Nothing
            If containerFilterQuery IsNot Nothing Then
                filteredTasks = _globalCache.Where(containerFilterQuery)
                ' Snapshot of the tasks that pass the selection filter but not the live filter;
                ' TotalCount and CompletedCount read it. It is replaced only when a selection
                ' predicate exists and the global cache holds tasks, otherwise the previous
                ' snapshot stays.
                _unfilteredTasks = filteredTasks.ToList
            End If
            If liveFilterQuery IsNot Nothing AndAlso filteredTasks IsNot Nothing Then
                filteredTasks = filteredTasks.Where(liveFilterQuery)
            ElseIf liveFilterQuery IsNot Nothing AndAlso filteredTasks Is Nothing Then
                filteredTasks = _globalCache.Where(liveFilterQuery)
            End If

            Return If(filteredTasks, _globalCache)
        End Function

        Public ReadOnly Property CurrentlyUsingBuckets As Boolean
            Get
                ' Buckets are used only when a smart view is set and it is grouped by Scrum.
                If _smartView Is Nothing OrElse _smartView.TaskGrouping <> TaskGroupings.Scrum Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The passed list is modified in place: dummies are appended to it, so the caller's list
        ''' ends up holding them too.
        ''' </summary>
        Private Function GetCombinedTasks(tasks As List(Of BoardTask), fillDummies As Boolean, useBuckets As Boolean) As IEnumerable(Of BoardTask)
            ' catch to ensure no fails occur
            tasks = If(tasks, New List(Of BoardTask))

            ' add global items to all known buckets
            If useBuckets Then AssignBucketsToTasks(tasks)

            ' if the grouping is active, we need to add dummy tasks (for empty buckets) so that the viewmodel can create
            ' contant for the empty buckets
            If fillDummies Then
                ' Scrum grouping gets one dummy set per empty bucket, other groupings get dummies
                ' derived from the tasks. DummyCache holds exactly the entries appended here.
                Dim dummies = If(useBuckets, GetBucketDummies(), GetTaskGroupDummies(tasks)).ToList
                _dummyCache = dummies
                tasks.AddRange(dummies)
            Else
                ' No dummies were appended, so DummyCache must not report stale ones.
                _dummyCache = Nothing
            End If

            Return tasks
        End Function

        Private Function GetSortedTasks(tasks As IEnumerable(Of BoardTask)) As ObservableCollection(Of BoardTask)
            Return New ObservableCollection(Of BoardTask)(_repository.OrderTasks(tasks))
        End Function

        Private Sub SortTasks()
            ' The flag blocks a nested call while the sort is running.
            If _isReordering = True Then Return

            _isReordering = True

            ' The order comes entirely from the repository's OrderTasks.
            Me.Sort(Function() Me._repository.OrderTasks(MyBase.Items).ToList)

            _isReordering = False
        End Sub

        ''' <summary>
        ''' Helper for the AppHub App Bar.
        ''' </summary>
        Public ReadOnly Property TotalCount As Integer
            Get
                ' Counts every state except OffeneAufgabe. Example: 10 unfiltered tasks, 3 of them
                ' OffeneAufgabe, gives 7.
                Return UnfilteredTasks.Where(Function(s) s.StateType <> AufgabenStatusInternals.OffeneAufgabe).Count
            End Get
        End Property

        ''' <summary>
        ''' Informative is counted as completed alongside Erledigt and Abgebrochen.
        ''' </summary>
        Private Shared _taskCompletedStates As New List(Of AufgabenStatusInternals) From {
            AufgabenStatusInternals.Informative,
            AufgabenStatusInternals.Erledigt,
            AufgabenStatusInternals.Abgebrochen
        }

        ''' <summary>
        ''' Helper for the AppHub App Bar.
        ''' </summary>
        Public ReadOnly Property CompletedCount As Integer
            Get
                ' Example: of those 10 tasks, 2 Erledigt, 1 Abgebrochen and 1 Informative give 4.
                ' Tasks hidden only by the live filter still count.
                Return UnfilteredTasks.Where(Function(s) _taskCompletedStates.Contains(s.StateType)).Count
            End Get
        End Property

#End Region


#Region "Reporting Properties"

        Private _disableReload As Boolean = True

#End Region


    End Class


#End Region


End Class

End Namespace
