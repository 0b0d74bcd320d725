' Loads customer projects from the database into CustomerProject models and keeps pending edits in
' memory until they are saved. Add, MarkAsChanged and Delete record edits in three sets. The read
' methods merge those sets over database results, so callers see unsaved edits: rows whose id is
' changed or deleted are dropped, and changed or new items are appended. Every database load goes
' through GetProjects(context, query), which then fills in category, group, state and task details
' in batches. SaveChanges writes the changes, deletions and inserts to a fresh context, commits
' them and then clears the pending sets.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.CustomerManagement
Imports Models.Repositories
Namespace CustomerManagement
    <RepositoryComponent>
    Partial Public Class CustomerProjectsRepository
        Inherits Object
        Implements ICustomerProjectRepository, IDataComponent, IGenericRepository(Of CustomerProject)

        ''' <summary>
        ''' Creates a new context for each operation; each operation disposes its context before it
        ''' returns.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Edited items that already exist in the database; SaveChangedProjects copies their values
        ''' onto the stored rows. The set never holds an item that is also in _newProjects.
        ''' </summary>
        Private _changedProjects As New HashSet(Of CustomerProject)
        ''' <summary>
        ''' Ids rather than items, so a deletion does not depend on which model instance was passed
        ''' in, and GetItem can rule out the database row by id alone.
        ''' </summary>
        Private _deletedProjects As New HashSet(Of Guid)
        ''' <summary>
        ''' Items to insert. Membership here and in _changedProjects uses the default equality of
        ''' CustomerProject, not ProjectUID.
        ''' </summary>
        Private _newProjects As New HashSet(Of CustomerProject)

        Public Sub New(contextFactory As Func(Of Entities))
            MyBase.New()
            ' Fails at construction so that later calls never need to check for a missing factory.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(item As CustomerProject) Implements IGenericRepository(Of CustomerProject).Add
            ' Null and duplicate items are ignored, so adding an item twice queues one insert.
            If item IsNot Nothing AndAlso Not _newProjects.Contains(item) Then _newProjects.Add(item)
        End Sub

        Public Sub Delete(item As CustomerProject) Implements IGenericRepository(Of CustomerProject).Delete
            ' The id check makes a second Delete of the same project a no-op.
            If item IsNot Nothing AndAlso Not _deletedProjects.Contains(item.ProjectUID) Then
                ' An item that was never saved is just dropped from the insert queue, so deleting
                ' it does not touch the database. Only stored projects get their id recorded for
                ' removal.
                If _newProjects.Contains(item) Then
                    _newProjects.Remove(item)
                Else
                    _deletedProjects.Add(item.ProjectUID)
                End If
                ' A deleted item must not also be written back as changed.
                _changedProjects.Remove(item)
            End If
        End Sub

        Public Sub MarkAsChanged(item As CustomerProject) Implements IGenericRepository(Of CustomerProject).MarkAsChanged
            ' New items are skipped because SaveNewProjects inserts them with their current values
            ' anyway.
            If item IsNot Nothing AndAlso Not _changedProjects.Contains(item) AndAlso Not _newProjects.Contains(item) Then
                _changedProjects.Add(item)
            End If
        End Sub
        ''' <summary>
        ''' Reads straight from the database and ignores pending changes. Cancelled projects are
        ''' excluded.
        ''' </summary>
        Public Function GetProjectsForEmployment(employmentId As Guid) As IEnumerable(Of CustomerProject) Implements ICustomerProjectRepository.GetProjectsForEmployment
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                ' This is left as an unexecuted query, so the Contains below becomes a subquery in
                ' the same SQL statement.
                Dim projectIds = (From x In context.KundenprojektteilnehmerSet
                                  Where x.BeschäftigungUID = employmentId
                                  Select x.ProjektUID)
                Return GetProjects(context, Function(x) projectIds.Contains(x.KundenprojektUID) AndAlso Not x.Storniert)
            End Using
        End Function

        ''' <summary>
        ''' The query is applied in memory to every stored project. The result is then narrowed to
        ''' projects the employment takes part in, without cancelled ones.
        ''' </summary>
        Public Function GetProjectsForEmployment(employmentId As Guid, query As IQuery(Of CustomerProject)) As IEnumerable(Of CustomerProject) Implements ICustomerProjectRepository.GetProjectsForEmployment
            Using context = _contextFactory.Invoke
                ' The join to the projects table drops participations in cancelled projects.
                Dim projectIds = (From x In context.KundenprojektteilnehmerSet Join y In context.KundenprojekteSet
                                                                         On x.ProjektUID Equals y.KundenprojektUID
                                  Where x.BeschäftigungUID = employmentId AndAlso Not y.Storniert
                                  Select x.ProjektUID)
                ' projectIds is still a database query, so each Contains call here runs against
                ' the open context. That is why the final ToList must happen inside the Using
                ' block.
                Return GetProjects(context).Where(query.AsExpression).ToList.Where(Function(s) projectIds.Contains(s.ProjectUID)).ToList
            End Using
        End Function

        ''' <summary>
        ''' Lookup order is changed items, then new items, then the database. An id recorded as
        ''' deleted returns Nothing even though its row still exists. Example: after Delete of
        ''' project P, GetItem(P.ProjectUID) finds nothing in the two sets and skips the database
        ''' because of the deleted check.
        ''' </summary>
        Public Function GetItem(id As Guid) As CustomerProject Implements ICustomerProjectRepository.GetProject, IGenericRepository(Of CustomerProject).GetItem
            Dim item = _changedProjects.FirstOrDefault(Function(x) x.ProjectUID = id)
            If item Is Nothing Then item = _newProjects.FirstOrDefault(Function(x) x.ProjectUID = id)
            If item Is Nothing AndAlso Not _deletedProjects.Contains(id) Then
                Using context = _contextFactory.Invoke
                    ' Loads and enriches every stored project before it picks the match.
                    Return GetProjects(context).FirstOrDefault(Function(x) x.ProjectUID = id)
                End Using
            End If
            Return item
        End Function

        Public Function GetItems(query As IQuery(Of CustomerProject)) As IEnumerable(Of CustomerProject) Implements IGenericRepository(Of CustomerProject).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke
                ' The plain query is used only while nothing is pending. Otherwise the cached
                ' edits must be merged.
                If _changedProjects.Count > 0 OrElse _deletedProjects.Count > 0 OrElse _newProjects.Count > 0 Then
                    Return GetItemsWithCache(context, query)
                End If
                Return GetProjects(context).Where(query.AsExpression).ToList
            End Using
        End Function

        Private Function GetItemsWithCache(context As Entities, query As IQuery(Of CustomerProject)) As IEnumerable(Of CustomerProject)
            ' Lazily combines the changed ids and the deleted ids. Example: changed B and deleted
            ' C give {B, C}.
            Dim deletedOrChanged = _changedProjects.Select(Function(x) x.ProjectUID).Union(_deletedProjects)
            ' With stored A, B, C and the set {B, C}, only A remains. B comes back below in its
            ' edited form, and C is gone.
            Dim items = GetProjects(context).Where(Function(x) Not deletedOrChanged.Contains(x.ProjectUID))
            Dim readItems = items.Where(query.AsExpression).ToList
            ' The same query filters the in-memory changed and new items, so edited values decide
            ' whether they match. Continuing the example, new D and edited B are appended if they
            ' match.
            Dim changedItems = _changedProjects.Union(_newProjects).AsQueryable.Where(query.AsExpression)
            readItems.AddRange(changedItems)
            Return readItems
        End Function

        Public Function GetProjects(ids As IEnumerable(Of Guid)) As IList(Of CustomerProject) Implements ICustomerProjectRepository.GetProjects
            ' Null or empty input returns an empty list without opening a context.
            If ids Is Nothing OrElse ids.Count = 0 Then Return New List(Of CustomerProject)
            Dim projects = GetProjects(Function(x) ids.Contains(x.KundenprojektUID))
            If _changedProjects.Count > 0 OrElse _deletedProjects.Count > 0 Then
                ' Copied into a HashSet so that RemoveAll checks membership quickly.
                Dim deletedOrChanged As New HashSet(Of Guid)(_changedProjects.Select(Function(x) x.ProjectUID).Union(_deletedProjects))
                projects.RemoveAll(Function(x) deletedOrChanged.Contains(x.ProjectUID))
            End If
            If _changedProjects.Count > 0 OrElse _newProjects.Count > 0 Then
                ' Pending items are matched by id only; the database filter is not reapplied to
                ' them.
                Dim filter As Func(Of CustomerProject, Boolean) = Function(x) ids.Contains(x.ProjectUID)
                projects.AddRange(_changedProjects.Where(filter))
                projects.AddRange(_newProjects.Where(filter))
            End If
            Return projects
        End Function

        Public Function GetCustomerContactProjects(contactId As Guid) As IList(Of CustomerProject) Implements ICustomerProjectRepository.GetCustomerContactProjects
            ' Reads the database only and ignores pending changes. A project matches if any of its
            ' partner rows names the contact.
            Return GetProjects(Function(x) x.Kundenprojektpartner.Where(Function(part) part.AnsprechpartnerUID = contactId).Count > 0)
        End Function

        Public Function GetCustomerProjects(customerId As Guid, visibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel, getDeleted As Boolean) As IList(Of CustomerProject) Implements ICustomerProjectRepository.GetCustomerProjects
            ' Visibility levels are compared numerically: a project matches when its level is at
            ' or below the requested one. Cancelled projects are included only when getDeleted is
            ' True.
            Dim projects = GetProjects(Function(x) x.KundeUID = customerId AndAlso
                                           x.Sichtbarkeitslevel <= visibilityLevel AndAlso
                                           (getDeleted OrElse Not x.Storniert))
            If _changedProjects.Count > 0 OrElse _deletedProjects.Count > 0 Then
                Dim deletedOrChanged As New HashSet(Of Guid)(_changedProjects.Select(Function(x) x.ProjectUID).Union(_deletedProjects))
                projects.RemoveAll(Function(x) deletedOrChanged.Contains(x.ProjectUID))
            End If
            If _changedProjects.Count > 0 OrElse _newProjects.Count > 0 Then
                ' Repeats the database filter with the model's property names, so pending items
                ' are selected by the same rules as stored rows.
                Dim filter As Func(Of CustomerProject, Boolean) = Function(x) x.CustomerUID = customerId AndAlso
                                           x.Visibility <= visibilityLevel AndAlso
                                           (getDeleted OrElse Not x.IsDeleted)
                projects.AddRange(_changedProjects.Where(filter))
                projects.AddRange(_newProjects.Where(filter))
            End If
            Return projects
        End Function

#Disable Warning CA1304 ' Specify CultureInfo
#Disable Warning CA1304 ' Specify CultureInfo
        ''' <summary>
        ''' Opens its own read-only context. Opening the connection explicitly lets the entity query
        ''' and the enrichment queries that follow share one connection until the context is
        ''' disposed.
        ''' </summary>
        Private Function GetProjects(query As Expressions.Expression(Of Func(Of Kundenprojekte, Boolean))) As List(Of CustomerProject)
            Dim projects As List(Of CustomerProject)
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                projects = GetProjects(context, query)
            End Using
            Return projects
        End Function

        ''' <summary>
        ''' All stored projects with their details, as a query that runs in memory.
        ''' </summary>
        Private Function GetProjects(context As Entities) As IQueryable(Of CustomerProject)
            ' Every call loads and enriches all stored projects before the caller filters them.
            Return GetProjects(context, Function(x) True).AsQueryable()
        End Function

        ''' <summary>
        ''' Counts each project's visible tasks: all of them, those whose state is done, the rest,
        ''' and those with a deadline.
        ''' </summary>
        Private Shared Sub SetTasks(context As Entities, info As LinkInfo)
            ' Left as a query so that it is composed into the task query as a subquery.
            Dim doneStates = context.StatuswerteSet.Where(Function(st) st.InternerWert = HumanResourcesEnums.TaskActionStatus.Erledigt).Select(Function(st) st.StatusUID)
            ' Only tasks in the display state NichtStorniert that belong to one of the loaded
            ' projects are read. Each task is reduced to three values before it is materialized.
            Dim tasks = context.TasksSet.Where(Function(t) t.KundenprojektUID.HasValue AndAlso info.ProjectIds.Contains(t.KundenprojektUID.Value) AndAlso t.Anzeigestatus = HumanResourcesEnums.TaskAnzeigeStatus.NichtStorniert).
                Select(Function(t) New With {.ProjectId = t.KundenprojektUID.Value, .Done = t.StatusUID.HasValue AndAlso doneStates.Contains(t.StatusUID.Value), .HasDeadline = t.Fälligkeit.HasValue}).ToList()
            For Each projectTasks In tasks.GroupBy(Function(t) t.ProjectId)
                ' The key always exists, because the task query only returns tasks whose project
                ' id is in info.ProjectIds.
                Dim project = info.ProjectsById(projectTasks.Key)
                project.Tasks = projectTasks.Count()
                project.ClosedTasks = projectTasks.Count(Function(t) t.Done)
                ' Example: 5 tasks, 2 done and 3 with a deadline give Tasks 5, ClosedTasks 2,
                ' OpenTasks 3 and TasksWithDeadline 3. Projects that have no such tasks are not
                ' visited, and their counts keep whatever the model starts with.
                project.OpenTasks = project.Tasks - project.ClosedTasks
                project.TasksWithDeadline = projectTasks.Count(Function(t) t.HasDeadline)
            Next
        End Sub

        Private Function GetProjects(context As Entities, query As Expressions.Expression(Of Func(Of Kundenprojekte, Boolean))) As List(Of CustomerProject)
            ' The filter and the projection run in SQL. Names from related rows (customer, default
            ' parent task, default task project) are read through navigation properties in the
            ' same statement.
            Dim projects = From project In context.KundenprojekteSet.Where(query) Select New CustomerProject With {.Budget = project.Budget, .CategoryUID = project.KategorieUID, .Color = project.Farbe, .Costs = project.Kosten, .CustomerAddressUID = project.KundenbetriebUID, .CustomerName = project.Kunden.Bezeichnung, .CustomerUID = project.KundeUID, .DefaultParentTaskName = project.Tasks1.Titel, .DefaultParentTaskUID = project.StandardOberaufgabeUID, .DefaultTasksProjectName = project.FST_Projekte.Bezeichnung, .DefaultTasksProjectUID = project.StandardAufgabenprojektUID, .Description = project.Beschreibung, .Duration = project.IstDauer, .GroupUID = project.GruppeUID, .IsDeleted = project.Storniert, .Name = project.Bezeichnung, .PlannedDuration = project.GeplanteDauer, .Priority = CType(project.Prio, HumanResourcesEnums.KundenprojektPrioritäten), .ProjectEnd = project.Ende, .ProjectStart = project.Beginn, .ProjectUID = project.KundenprojektUID, .ShortName = project.Kürzel, .SortId = project.SortId, .StateUID = project.StatusUID, .TypeUID = project.TypUID, .Visibility = CType(project.Sichtbarkeitslevel, HumanResourcesEnums.Sichtbarkeitslevel), .DefaultDocumentFolder = project.DokumenteOrdner}
            Dim projectList = projects.ToList
            ' Uses the same context, so the caller must keep it open until this returns.
            SetProjectInformation(context, projectList)
            Return projectList
        End Function
#Enable Warning CA1304 ' Specify CultureInfo
#Enable Warning CA1304 ' Specify CultureInfo

        Private Shared Sub SetProjectInformation(context As Entities, projects As List(Of CustomerProject))
            ' An empty load sends no lookup queries.
            If projects.Count = 0 Then Exit Sub

            ' One pass gathers the distinct ids. Each lookup below then needs one query for all
            ' projects instead of one per project.
            Dim info = GetLinkInfo(projects)
            SetCategories(context, info.CategoryProjects, info.CategoryIds)
            SetGroups(context, info.GroupProjects, info.GroupIds)
            SetStates(context, info.StateProjects, info.StateIds)
            SetTasks(context, info)
        End Sub

        ''' <summary>
        ''' Builds the per-load id sets and project lists. Only projects with a category, group or
        ''' state go into the matching list, so the Set methods can read .Value safely.
        ''' </summary>
        Private Shared Function GetLinkInfo(projects As List(Of CustomerProject)) As LinkInfo
            Dim info As New LinkInfo
            Dim project As CustomerProject = Nothing
            For i = 0 To projects.Count - 1
                project = projects.Item(i)
                info.ProjectIds.Add(project.ProjectUID)
                ' Dictionary.Add throws if two loaded projects share a ProjectUID.
                info.ProjectsById.Add(project.ProjectUID, project)
                If project.CategoryUID.HasValue Then
                    info.CategoryIds.Add(project.CategoryUID.Value)
                    info.CategoryProjects.Add(project)
                End If
                If project.GroupUID.HasValue Then
                    info.GroupIds.Add(project.GroupUID.Value)
                    info.GroupProjects.Add(project)
                End If
                If project.StateUID.HasValue Then
                    info.StateIds.Add(project.StateUID.Value)
                    info.StateProjects.Add(project)
                End If
            Next
            Return info
        End Function

        ''' <summary>
        ''' Fills in category display fields with one query over the distinct ids.
        ''' </summary>
        Private Shared Sub SetCategories(context As Entities, projects As List(Of CustomerProject), categoryIds As IEnumerable(Of Guid))
            If projects.Count = 0 Then Exit Sub

            Dim categories = (From cat In context.KategorienSet
                              Where categoryIds.Contains(cat.KategorieUID)
                              Select cat.KategorieUID, cat.Bezeichnung, cat.Farbe, cat.Kürzel, cat.SortId
                       ).ToDictionary(Function(x) x.KategorieUID, Function(x) x)
            For Each project In projects
                ' The indexer throws KeyNotFoundException when a project's category id has no row
                ' in the categories table.
                Dim category = categories(project.CategoryUID.Value)
                project.CategoryColor = category.Farbe
                project.CategoryName = category.Bezeichnung
                project.CategoryShortName = category.Kürzel
                project.CategorySortId = category.SortId
            Next
        End Sub

        ''' <summary>
        ''' Fills in group display fields with one query over the distinct ids; a group id with no
        ''' row throws at the indexer below.
        ''' </summary>
        Private Shared Sub SetGroups(context As Entities, projects As List(Of CustomerProject), groupIds As IEnumerable(Of Guid))
            If projects.Count = 0 Then Exit Sub

            Dim groups = (From grp In context.GruppenSet
                          Where groupIds.Contains(grp.GruppeUID)
                          Select grp.GruppeUID, grp.Bezeichnung, grp.Farbe, grp.Kürzel, grp.SortId
                   ).ToDictionary(Function(x) x.GruppeUID, Function(x) x)
            For Each project In projects
                Dim group = groups(project.GroupUID.Value)
                project.GroupColor = group.Farbe
                project.GroupName = group.Bezeichnung
                project.GroupShortName = group.Kürzel
                project.GroupSortId = group.SortId
            Next
        End Sub

        ''' <summary>
        ''' Fills in state display fields and the small icon from the linked symbol row, in one
        ''' query over the distinct ids.
        ''' </summary>
        Private Shared Sub SetStates(context As Entities, projects As List(Of CustomerProject), stateIds As IEnumerable(Of Guid))
            If projects.Count = 0 Then Exit Sub

            Dim states = (From state In context.StatuswerteSet
                          Where stateIds.Contains(state.StatusUID)
                          Select state.StatusUID, state.Bezeichnung, state.Farbe, state.Kürzel, state.SortId, state.Symbole.SymbolKlein
                   ).ToDictionary(Function(x) x.StatusUID, Function(x) x)
            For Each project In projects
                ' A state id with no matching status row throws KeyNotFoundException here.
                Dim state = states(project.StateUID.Value)
                project.StateColor = state.Farbe
                project.StateIcon = state.SymbolKlein
                project.StateName = state.Bezeichnung
                project.StateShortName = state.Kürzel
                project.StateSortId = state.SortId
            Next
        End Sub

        ''' <summary>
        ''' Discards all pending edits without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges, IGenericRepository(Of CustomerProject).ClearChanges
            _changedProjects.Clear()
            _deletedProjects.Clear()
            _newProjects.Clear()
        End Sub

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges, IGenericRepository(Of CustomerProject).SaveChanges
            ' When nothing is pending, no context is created.
            If _changedProjects.Count > 0 OrElse _deletedProjects.Count > 0 OrElse _newProjects.Count > 0 Then
                Using context = _contextFactory.Invoke
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    ' Commits before clearing. If the commit throws, ClearChanges is skipped and
                    ' the pending sets are kept.
                    context.SaveChanges()
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Writes into a context that the caller shares. The caller is responsible for committing
        ''' it and for calling ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Only queues work on the given context; it neither commits nor clears the pending sets.
        ''' Changes, deletions and inserts are applied in that order.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedProjects.Count > 0 Then SaveChangedProjects(context)
            If _deletedProjects.Count > 0 Then SaveDeletedProjects(context)
            If _newProjects.Count > 0 Then SaveNewProjects(context)
        End Sub

        Private Sub SaveChangedProjects(context As Entities)
            ' A changed item whose row no longer exists is skipped without an error.
            Dim ids As IEnumerable(Of Guid) = _changedProjects.Select(Function(x) x.ProjectUID)
            Dim projects = (From x In context.KundenprojekteSet
                            Where ids.Contains(x.KundenprojektUID)
                        ).ToDictionary(Function(x) x.KundenprojektUID, Function(x) x)
            Dim project As Kundenprojekte = Nothing
            For Each item In _changedProjects
                If projects.TryGetValue(item.ProjectUID, project) Then
                    ' Assigning to tracked entities is enough: the context's SaveChanges detects
                    ' the new values and issues the updates.
                    With project
                        .Beginn = item.ProjectStart
                        .Beschreibung = item.Description
                        .Bezeichnung = item.Name
                        .Budget = item.Budget
                        .Ende = item.ProjectEnd
                        .Farbe = item.Color
                        .GeplanteDauer = item.PlannedDuration
                        .GruppeUID = item.GroupUID
                        .IstDauer = item.Duration
                        .KategorieUID = item.CategoryUID
                        .Kosten = item.Costs
                        .KundenbetriebUID = item.CustomerAddressUID
                        .KundenprojektUID = item.ProjectUID
                        .KundeUID = item.CustomerUID
                        .Kürzel = item.ShortName
                        .Prio = CType(item.Priority, Integer)
                        .Sichtbarkeitslevel = CType(item.Visibility, Integer)
                        .SortId = item.SortId
                        .StandardAufgabenprojektUID = item.DefaultTasksProjectUID
                        .StandardOberaufgabeUID = item.DefaultParentTaskUID
                        .StatusUID = item.StateUID
                        .Storniert = item.IsDeleted
                        .TypUID = item.TypeUID
                        .DokumenteOrdner = item.DefaultDocumentFolder
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedProjects(context As Entities)
            ' Participant rows are removed before the project rows, so no participant is left
            ' pointing at a removed project. ToList loads the entities that RemoveRange needs.
            context.KundenprojektteilnehmerSet.RemoveRange(context.KundenprojektteilnehmerSet.Where(Function(x) _deletedProjects.Contains(x.ProjektUID)).ToList)
            context.KundenprojekteSet.RemoveRange(context.KundenprojekteSet.Where(Function(x) _deletedProjects.Contains(x.KundenprojektUID)).ToList)
        End Sub

        Private Sub SaveNewProjects(context As Entities)
            ' Select is lazy, and AddRange enumerates it once. Unlike SaveChangedProjects,
            ' Priority and Visibility are assigned without an explicit CType.
            Dim projects = _newProjects.Select(Function(project) New Kundenprojekte With {.Beginn = project.ProjectStart, .Beschreibung = project.Description, .Bezeichnung = project.Name, .Budget = project.Budget, .Ende = project.ProjectEnd, .Farbe = project.Color, .GeplanteDauer = project.PlannedDuration, .GruppeUID = project.GroupUID, .IstDauer = project.Duration, .KategorieUID = project.CategoryUID, .Kosten = project.Costs, .KundenbetriebUID = project.CustomerAddressUID, .KundenprojektUID = project.ProjectUID, .KundeUID = project.CustomerUID, .Kürzel = project.ShortName, .Prio = project.Priority, .Sichtbarkeitslevel = project.Visibility, .SortId = project.SortId, .StandardAufgabenprojektUID = project.DefaultTasksProjectUID, .StandardOberaufgabeUID = project.DefaultParentTaskUID, .StatusUID = project.StateUID, .Storniert = project.IsDeleted, .TypUID = project.TypeUID, .DokumenteOrdner = project.DefaultDocumentFolder})
            context.KundenprojekteSet.AddRange(projects)
        End Sub

#Disable Warning CA1304 ' Specify CultureInfo
#Disable Warning CA1304 ' Specify CultureInfo
        ''' <summary>
        ''' Uses the caller's context and reads only id, name and colour, keyed by id. Ids without a
        ''' row are simply absent from the result.
        ''' </summary>
        Public Shared Function GetProjectData(context As Entities, projectIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, ProjectData)
            Return (From project In context.KundenprojekteSet
                    Where projectIds.Contains(project.KundenprojektUID)
                    Select New ProjectData With {.Id = project.KundenprojektUID, .Color = project.Farbe, .Name = project.Bezeichnung}
              ).ToDictionary(Function(k) k.Id, Function(v) v)
        End Function
#Enable Warning CA1304 ' Specify CultureInfo
#Enable Warning CA1304 ' Specify CultureInfo

        ''' <summary>
        ''' Holds what GetLinkInfo collects during one load: every project by id, plus the distinct
        ''' category, group and state ids and the projects that carry them.
        ''' </summary>
        Private Class LinkInfo

            Public Sub New()
                MyBase.New()
            End Sub

            Public ProjectIds As New List(Of Guid)
            Public ProjectsById As New Dictionary(Of Guid, CustomerProject)

            Public CategoryIds As New HashSet(Of Guid)
            Public CategoryProjects As New List(Of CustomerProject)

            Public GroupIds As New HashSet(Of Guid)
            Public GroupProjects As New List(Of CustomerProject)

            Public StateIds As New HashSet(Of Guid)
            Public StateProjects As New List(Of CustomerProject)

        End Class

        ''' <summary>
        ''' A small result type for GetProjectData that carries only the fields callers need for
        ''' display.
        ''' </summary>
        Public Class ProjectData

            Public Sub New()
                MyBase.New()
            End Sub
            Public Property Id As Guid

            Public Property Name As String

            Public Property Color As Integer

        End Class

    End Class

End Namespace
