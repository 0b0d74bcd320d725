' Supplies the task board with its bucket, context and archived-state lookups, the task storage it
' binds to, and the option lists for its filters. ChangeContext rewrites the context fields of the
' selected detail task and marks it changed in the repository, then saves and refreshes the task
' list and the detail view, in that order. CreateTasksStorage builds the storage lazily and passes
' it delegates for filters, buckets and filter loading; its TaskChanged event triggers a task
' refresh. GetTaskFilter assembles six option lists from the distinct keys found in the given
' tasks, and the three shown helpers mark every entry as selected.
Imports HumanResourcesEnums
Imports Models.Administration
Imports Models.Common
Imports Models.Feeds
Imports Models.ScrumBuckets
Imports Models.TaskManagement
Imports Models.Solrotro
Imports Models.Solrotro.Queries
Imports Models.Solrotro.TaskBoard
Imports Models.Solrotro.Tasks
Imports NodaTime
Imports ViewModels.Services
Imports ViewModels.Solrotro.Queries
Imports System.Threading.Tasks
Imports ExtensionMethods
Imports Employment = Models.Feeds.Employment

Namespace Solrotro.Tasks
    Partial Public Class TaskBoardViewModel
        Inherits AutoSaveViewModelBase

        ' Liefert nach Möglichkeit die aktuellen Filter der Anzeige

        Public Sub ChangeContext(contextId As Guid)
            ' Does nothing unless a task is selected. Guid.Empty, or an id missing from
            ' _allContexts, falls back to a new "no context" entry whose other fields keep their
            ' defaults.
            If IsTaskSelected Then
                Dim context As TaskContext = Nothing
                If contextId <> Guid.Empty Then
                    context = _allContexts.FirstOrDefault(Function(c) c.ContextUID = contextId)
                End If
                If context Is Nothing Then
                    context = New TaskContext()
                    context.Name = _services?.GetLocalizationService()?.NoContext
                    context.ContextUID = Guid.Empty
                End If
                With _detailTask
                    .ContextColor = context.Color
                    .ContextName = context.Name
                    .ContextShortName = context.Shortname
                    .ContextSortId = context.SortId
                    ' The fallback's empty Guid is stored as Nothing, so the task ends up without
                    ' a context rather than pointing at Guid.Empty.
                    .ContextUID = If(context.ContextUID <> Guid.Empty, context.ContextUID, CType(Nothing, Guid?))
                    .ParentContextUID = context.ParentUID
                End With
                ' Marks the task as changed before OnSaveChanges so the edited context is part of
                ' the save; the list and detail refreshes run after it.
                _repository.Tasks.MarkAsChanged(_detailTask)
                OnSaveChanges()
                OnUpdateTasks(False)
                UpdateTaskDetail()
            End If
        End Sub

        ''' <summary>
        ''' Drops a task from the storage once it no longer matches the active filter. A Nothing
        ''' task is ignored.
        ''' </summary>
        Private Sub CheckTaskFitsInCurrentFilterOtherwiseRemove(task As BoardTask)
            If task IsNot Nothing AndAlso Not Tasks.TaskFitsInCurrentFilter(task) Then
                Tasks.Remove(task)
            End If
        End Sub

        ''' <summary>
        ''' Returns the bucket sets visible under the current user's employment rights, the buckets
        ''' they reference, and a map from bucket set UID to its distinct bucket UIDs. The three
        ''' repository reads run in sequence, each keyed by the result of the previous one.
        ''' </summary>
        Private Function GetBuckets() As Tuple(Of IList(Of BucketSet), IList(Of Bucket), Dictionary(Of Guid, HashSet(Of Guid)))

            ' If any service in this null-conditional chain is missing, the resolver is Nothing
            ' and both query arguments become Nothing.
            Dim employmentRightsResolver = _services?.GetEnvironmentProvider()?.GetUserEmploymentRightsResolver() _
                                        ?.GetRights()

            ' Alle Bucketsets für die rechten Mitarbeiter holen
            Dim bucketSetsQuery = New BucketSetsQuery(employmentRightsResolver?.Item1, employmentRightsResolver?.Item2)
            Dim bucketSets = _repository.Bucket.BucketSet.GetBucketSets(bucketSetsQuery)

            ' Die BucketSetBuckets zu den Bucketsets laden
            Dim bucketSetBuckets =
                _repository.Bucket.BucketSetBucket.GetBucketSetBuckets(bucketSets.Select(Function(x) x.BucketSetUID))

            ' So, jetzt zum einfacheren Auffinden die BucketSetBuckets nach BucketSet gruppieren und BucketUIDs hashen, um die Buckets zu laden
            ' Kandidat für drei getypte Tuples
            Dim groupedBucketSetBuckets =
                bucketSetBuckets _
                    .GroupBy(Function(x) x.BucketSetUID,
                             Function(BucketSetUID, group) New With {Key .BucketSetUID = BucketSetUID,
                                                                        .Group = group}) _
                    .ToDictionary(Function(x) x.BucketSetUID,
                                  Function(x) New HashSet(Of Guid)(x.Group.Select(Function(y) y.BucketUID).Distinct))

            ' Und nun die eigentlichen Buckets laden (werden für Lookup in der CollectionView des Boards benötigt)
            Dim buckets =
                _repository.Bucket.Bucket.GetBuckets(
                    groupedBucketSetBuckets.SelectMany(Function(x) x.Value))

            ' A bucket set with no BucketSetBucket rows gets no key in the dictionary, so lookups
            ' by its UID must handle a missing key.
            Return New Tuple(Of IList(Of BucketSet), IList(Of Bucket), Dictionary(Of Guid, HashSet(Of Guid)))(
                bucketSets, buckets, groupedBucketSetBuckets)
        End Function

        ''' <summary>
        ''' Loads the task states whose internal status is Archiviert.
        ''' </summary>
        Private Function GetArchivedStates() As IEnumerable(Of State)
            Return _repository.States.GetStates(StatuswerteTypen.Aufgaben, AufgabenStatusInternals.Archiviert, False)
        End Function

        Private Function GetContexts() As IEnumerable(Of TaskContext)

            ' Insert is called on the result, so GetCurrentContexts must return a mutable list.
            Dim contexts = _repository.TaskContext.GetCurrentContexts(False)
            ' Da nicht alle Tasks einen context haben, brauchen wir einen leeren default eintrag
            contexts.Insert(0, New TaskContext() With {.Color = -1, .ContextUID = Guid.Empty,
                                                       .Name = _services?.GetLocalizationService()?.NoContext})
            ' Sorting happens after the insert, so the empty entry ends up wherever its default
            ' SortId sorts, not necessarily first.
            Return contexts.OrderBy(Function(s) s.SortId)
        End Function

        Public ReadOnly Property Tasks As TasksStorage
            Get
                Return _tasksStorage
            End Get
        End Property

        Private Sub HandleTaskChanged(sender As Object, e As EventArgs)
            OnUpdateTasks(False)
        End Sub

        ''' <summary>
        ''' Builds a new storage only when none exists or the current one is empty, so a filled
        ''' storage keeps its contents. Buckets are passed as a lambda, so the storage reads the
        ''' current _buckets field at call time rather than a snapshot.
        ''' </summary>
        Private Sub CreateTasksStorage()
            If _tasksStorage Is Nothing OrElse _tasksStorage.IsEmpty Then
                _tasksStorage = New TasksStorage(_repository.TaskBoardRepository, _getFilter,
                                                 AddressOf GetFiltersQuery,
                                                 Function() _buckets, AddressOf LoadTaskFilterAsync,
                                                 _dispatcher, _services)
                OnPropertyChanged(NameOf(Tasks))
                ' Each change reported by the storage reloads the tasks via OnUpdateTasks(False).
                AddHandler _tasksStorage.TaskChanged, AddressOf HandleTaskChanged
            End If
        End Sub

#Region "Filter"

        ''' <summary>
        ''' The tuple is filled by position, in the order the six helpers are called, so reordering
        ''' the calls changes which list lands in which named element.
        ''' </summary>
        Private Function GetTaskFilter(tasks As IEnumerable(Of BoardTask)) _
            As (Editors As IEnumerable(Of Selectable(Of TaskFolder)),
            Contexts As IEnumerable(Of Selectable(Of TaskContext)),
            People As IEnumerable(Of Selectable(Of Employment)),
            Types As IEnumerable(Of Selectable(Of Type)),
            Marker As IEnumerable(Of Selectable(Of NameValuePair(Of TaskMarkierungen))),
            Priorities As IEnumerable(Of Selectable(Of NameValuePair(Of TaskPrioritäten))))
            Return _
                (GetTaskFolders(tasks), GetTaskContexts(tasks), GetTaskEditors(tasks), GetTaskTypes(tasks),
                GetTaskMarker(tasks), GetTaskPriorities(tasks))
        End Function

        ''' <summary>
        ''' Null or empty input yields an empty array. Otherwise, tasks with ProjectUID Guid.Empty
        ''' produce a leading "Eingang" entry, followed by the real folders sorted by IdPrefix,
        ''' SortId and Name. Example: project UIDs A, Empty, A give the set {A, Empty}, which yields
        ''' Eingang and then folder A.
        ''' </summary>
        Private Function GetTaskFolders(tasks As IEnumerable(Of BoardTask)) As IList(Of Selectable(Of TaskFolder))
            If tasks Is Nothing _
                    OrElse tasks.Count = 0 _
                Then Return New Selectable(Of TaskFolder)() {}
            Dim folders = New HashSet(Of Guid)(tasks.Select(Function(task) task.ProjectUID).Distinct)
            Dim result As New List(Of Selectable(Of TaskFolder))
            If folders.Contains(Guid.Empty) _
                Then result.Add(
                    New Selectable(Of TaskFolder) _
                     With {.IsSelected = True, .SelectableObject = New TaskFolder() With {.ProjectUID = Guid.Empty,
                                                                                          .Name = "Eingang"},
                           .SelectableObjectId = Guid.Empty})
            ' Guid.Empty stays in the set handed to GetItems; only folders the repository returns
            ' are added.
            result.AddRange(
                _repository.TaskFolders.GetItems(folders) _
                    .OrderBy(Function(project) project.IdPrefix) _
                    .ThenBy(Function(project) project.SortId) _
                    .ThenBy(Function(project) project.Name) _
                    .Select(Function(project) New Selectable(Of TaskFolder)(project) With {.SelectableObjectId = project.ProjectUID, .IsSelected = True}))
            Return result
        End Function

        Private Function GetTaskContexts(tasks As IEnumerable(Of BoardTask)) As IList(Of Selectable(Of TaskContext))
            If tasks Is Nothing _
                    OrElse tasks.Count = 0 _
                Then Return New Selectable(Of TaskContext)() {}
            ' Nothing in this nullable set stands for tasks without a context, matching how
            ' ChangeContext stores a cleared context.
            Dim contexts = New HashSet(Of Guid?)(tasks.Select(Function(task) task.ContextUID).Distinct)
            Dim result As New List(Of Selectable(Of TaskContext))
            ' The "no context" entry uses Nothing as its SelectableObjectId, so it matches tasks
            ' whose ContextUID is Nothing.
            If contexts.Contains(Nothing) _
                Then result.Add(
                    New Selectable(Of TaskContext) _
                        With {.IsSelected = True, .SelectableObjectId = Nothing,
                              .SelectableObject = New TaskContext() _
                                      With {.Color = -1, .ContextUID = Guid.Empty,
                                            .Name = _services?.GetLocalizationService()?.NoContext}})
            ' Contexts are loaded with a query that keeps only those whose ContextUID occurs in
            ' the set, and they are added in repository order without further sorting.
            result.AddRange(
                _repository.TaskContext.GetItems(New Models.Repositories.Query(Of TaskContext)(Function(s) contexts.Contains(s.ContextUID))) _
                    .Select(Function(context) New Selectable(Of TaskContext)(context) With {.SelectableObjectId = context.ContextUID, .IsSelected = True}))
            Return result
        End Function

        Private Function GetTaskEditors(tasks As IEnumerable(Of BoardTask)) As IList(Of Selectable(Of Employment))
            If tasks Is Nothing _
                    OrElse tasks.Count = 0 _
                Then Return New Selectable(Of Employment)() {}
            ' Editors are deduplicated the same way. Example: EditorUIDs X, Nothing, X give {X,
            ' Nothing}, which yields a "None" entry and then employment X.
            Dim employments = New HashSet(Of Guid?)(tasks.Select(Function(task) task.EditorUID).Distinct)
            Dim result As New List(Of Selectable(Of Employment))
            If employments.Contains(Nothing) Then
                result.Add(
                    New Selectable(Of Employment) _
                     With {.IsSelected = True, .SelectableObjectId = Nothing,
                           .SelectableObject = New Employment() _
                                   With {.EmploymentUID = Guid.Empty,
                                         .Nickname = _services?.GetLocalizationService()?.None,
                                         .Color = -1}})
                ' Nothing is removed before the load because GetValueOrDefault would turn it into
                ' Guid.Empty and request an employment with that UID.
                employments.Remove(Nothing)
            End If
            result.AddRange(
                _repository.Employments.GetItems(employments.Select(Function(s) s.GetValueOrDefault)) _
                    .Select(Function(contact) New Selectable(Of Employment)(contact) With {.SelectableObjectId = contact.EmploymentUID, .IsSelected = True}))
            Return result
        End Function

#End Region
    End Class
End Namespace
