' Buffers pending folder additions, edits and deletions in memory and merges them into reads from
' the database, so callers see their unsaved work. Reads open a context from the factory, query
' GetProjects, hide rows whose ID is pending as changed or deleted, then append the matching
' pending objects. Result sets then go through FillProjectInfo, which gathers referenced IDs per
' folder and lets each Set method resolve display data in one query per kind. The three pending
' sets are shared by every method of the instance.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports ExtensionMethods
Imports Models.TaskManagement
Imports Models.Repositories

Namespace TaskManagement
    <RepositoryComponent>
    Partial Public Class FoldersRepository
        Implements ITaskFoldersRepository, IDataComponent

        ''' <summary>
        ''' Each public read opens and disposes its own context through this factory, except
        ''' GetEmploymentFolders, which uses the caller's context.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Edited folders whose in-memory instances replace their database rows on reads;
        ''' membership uses TaskFolder equality, not ProjectUID.
        ''' </summary>
        Private _changedProjects As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)()
        ''' <summary>
        ''' Deletions are kept by ProjectUID only, so a deleted row can be hidden from queries
        ''' without loading it.
        ''' </summary>
        Private _deletedProjects As HashSet(Of Guid) = New HashSet(Of Guid)()
        Private _newProjects As HashSet(Of TaskFolder) = New HashSet(Of TaskFolder)()

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            Me._contextFactory = contextFactory

        End Sub

        Public Sub Add(item As TaskFolder) Implements ITaskFoldersRepository.Add

            ' Null and already added items are ignored, so repeated calls leave one pending
            ' insert.
            If item Is Nothing OrElse _newProjects.Contains(item) Then Return

            _newProjects.Add(item)

        End Sub

        Public Sub Delete(item As TaskFolder) Implements ITaskFoldersRepository.Delete

            If item Is Nothing OrElse _deletedProjects.Contains(item.ProjectUID) Then Return

            ' A folder added and deleted before saving never reached the database, so it is
            ' dropped instead of being recorded as a deletion.
            If _newProjects.Contains(item) Then
                _newProjects.Remove(item)
            Else
                _deletedProjects.Add(item.ProjectUID)
            End If
            ' Removing it from the changed set matters because GetItem looks there first and would
            ' otherwise still return the deleted folder.
            _changedProjects.Remove(item)

        End Sub

        Public Sub MarkAsChanged(item As TaskFolder) Implements ITaskFoldersRepository.MarkAsChanged

            ' A new folder is inserted with its current state anyway, so it is not tracked as
            ' changed too.
            If item Is Nothing OrElse _changedProjects.Contains(item) OrElse _newProjects.Contains(item) Then Return
            _changedProjects.Add(item)

        End Sub

        Public Function GetItem(id As Guid) As TaskFolder Implements ITaskFoldersRepository.GetItem

            ' Pending objects win over the database: changed, then new, and only then a query,
            ' which is skipped for deleted IDs so those return Nothing.
            Dim folder = _changedProjects.FirstOrDefault(Function(x) x.ProjectUID = id)
            If folder Is Nothing Then folder = _newProjects.FirstOrDefault(Function(x) x.ProjectUID = id)
            If folder Is Nothing AndAlso Not _deletedProjects.Contains(id) Then
                Using context = _contextFactory.Invoke()
                    folder = GetProjects(context).FirstOrDefault(Function(x) x.ProjectUID = id)

                    ' Only a folder loaded here gets its names filled; pending folders are
                    ' returned as they are.
                    If folder IsNot Nothing Then FillProjectInfo(context, {folder})
                End Using
            End If
            Return folder

        End Function

        Public Function GetItems(ids As IEnumerable(Of Guid)) As IList(Of TaskFolder) Implements ITaskFoldersRepository.GetItems

            ' Null or empty ids give an empty array without opening a context.
            If ids Is Nothing OrElse ids.Count = 0 Then Return New TaskFolder() {}

            Using context = _contextFactory.Invoke()
                ' Pending edits come from memory and deletions not at all, so their rows are
                ' excluded. For example, with A changed and B deleted, a request for A, B and C
                ' reads only C from the database and then appends the in-memory A.
                Dim changedOrDeletedIds = (From folder In _changedProjects
                                   Select folder.ProjectUID).Union(_deletedProjects)

                Dim folders = (From folder In GetProjects(context)
                               Where ids.Contains(folder.ProjectUID) _
                                   AndAlso Not changedOrDeletedIds.Contains(folder.ProjectUID)).ToList()

                If _changedProjects.Count > 0 OrElse _newProjects.Count > 0 Then _
                    folders.AddRange(_changedProjects.Union(_newProjects).Where(Function(x) ids.Contains(x.ProjectUID)))

                FillProjectInfo(context, folders)

                Return folders
            End Using

        End Function

        Public Function GetItems(query As IQuery(Of TaskFolder)) As IEnumerable(Of TaskFolder) Implements ITaskFoldersRepository.GetItems

            If query Is Nothing Then Throw New ArgumentNullException("query")

            Dim folders As IEnumerable(Of TaskFolder) = New TaskFolder() {}
            Using context = _contextFactory.Invoke()
                ' With nothing pending the query runs straight on the database; otherwise the
                ' merge in GetFoldersWithCache is needed.
                If _changedProjects.Count = 0 AndAlso _deletedProjects.Count = 0 AndAlso _newProjects.Count = 0 Then
                    folders = GetProjects(context).Where(query.AsExpression).ToList()
                Else
                    folders = GetFoldersWithCache(context, query.AsExpression)
                End If
                FillProjectInfo(context, folders)

                Return folders
            End Using

        End Function

        Public Function GetAllFolders() As IEnumerable(Of TaskFolder)

            Using context = _contextFactory.Invoke()
                ' An always-true predicate returns every database folder not hidden by pending
                ' state plus all changed and new ones; the list is built before the context is
                ' disposed.
                Return GetFoldersWithCache(context, Function(s) True)
            End Using

        End Function

        ''' <summary>
        ''' The caller owns the context and must keep it open during the call.
        ''' </summary>
        Public Function GetEmploymentFolders(context As Entities, employmentId As Guid) As IList(Of TaskFolder)

            Return GetFoldersWithCache(context, GetEmploymentTaskFolderQuery.GetQuery(context, employmentId)).ToList

        End Function

        Private Function GetFoldersWithCache(context As Entities, query As Expression(Of Func(Of TaskFolder, Boolean))) As IEnumerable(Of TaskFolder)

            Dim changedOrDeletedIds = (From folder In _changedProjects
                               Select folder.ProjectUID).Union(_deletedProjects)
            ' The same predicate filters the database rows here and the pending objects below.
            Dim folders = (From folder In GetProjects(context)
                           Where Not changedOrDeletedIds.Contains(folder.ProjectUID)).Where(query).ToList()

            ' AsQueryable lets the expression tree run in memory over the pending objects, so one
            ' predicate serves both sources.
            Dim unsavedFolders = _changedProjects.Union(_newProjects).AsQueryable.Where(query)
            folders.AddRange(unsavedFolders)

            FillProjectInfo(context, folders)

            Return folders

        End Function

        ''' <summary>
        ''' Resolves display data for all given folders with one lookup per reference kind rather
        ''' than one per folder.
        ''' </summary>
        Private Sub FillProjectInfo(context As Entities, projects As IEnumerable(Of TaskFolder))

            Dim referencedEntities = GetProjectReferences(projects)

            SetEmployments(context, referencedEntities.employmentIds, referencedEntities.projectsWithCreators, referencedEntities.projectsWithOwners)
            SetCategories(context, referencedEntities.categoryIds, referencedEntities.projectsWithCategories)
            SetGroups(context, referencedEntities.groupIds, referencedEntities.projectsWithGroups)
            SetFactories(context, referencedEntities.factoryIds, referencedEntities.projectsWithFactories)
            SetDepartments(context, referencedEntities.departmentIds, referencedEntities.projectsWithDepartments)
            SetContexts(context, referencedEntities.contextIds, referencedEntities.projectsWithContexts)
            SetSymbols(context, referencedEntities.symbolIds, referencedEntities.projectsWithSymbols)
            ' SetParentFolders is the only setter that also receives the full folder list.
            SetParentFolders(context, referencedEntities.parentIds, projects, referencedEntities.projectsWithParents)

        End Sub

        Private Function GetProjectReferences(projects As IEnumerable(Of TaskFolder)) As ProjectReferences

            If projects Is Nothing Then Return New ProjectReferences()

            Dim referencedEntities = New ProjectReferences()
            ' Walks the folders by position, recording each referenced ID together with the folder
            ' in the matching list so the setters know which objects to update.
            For i = 0 To projects.Count() - 1

                Dim project = projects(i)

                ' A creator is always recorded; the other references only when present.
                referencedEntities.employmentIds.Add(project.CreatorUID)
                referencedEntities.projectsWithCreators.Add(project)

                If project.OwnerUID.HasValue Then
                    referencedEntities.employmentIds.Add(project.OwnerUID.Value)
                    referencedEntities.projectsWithOwners.Add(project)
                End If

                If project.CategoryUID.HasValue Then
                    referencedEntities.categoryIds.Add(project.CategoryUID.Value)
                    referencedEntities.projectsWithCategories.Add(project)
                End If

                If project.GroupUID.HasValue Then
                    referencedEntities.groupIds.Add(project.GroupUID.Value)
                    referencedEntities.projectsWithGroups.Add(project)
                End If

                If project.DefaultContextUID.HasValue Then
                    referencedEntities.contextIds.Add(project.DefaultContextUID.Value)
                    referencedEntities.projectsWithContexts.Add(project)
                End If

                If project.DepartmentUID.HasValue Then
                    referencedEntities.departmentIds.Add(project.DepartmentUID.Value)
                    referencedEntities.projectsWithDepartments.Add(project)
                End If

                ' Factory and parent use Guid.Empty, not a null value, to mean none.
                If project.FactoryUID <> Guid.Empty Then
                    referencedEntities.factoryIds.Add(project.FactoryUID)
                    referencedEntities.projectsWithFactories.Add(project)
                End If

                If project.SymbolUID.HasValue Then
                    referencedEntities.symbolIds.Add(project.SymbolUID.Value)
                    referencedEntities.projectsWithSymbols.Add(project)
                End If

                If project.ParentUID <> Guid.Empty Then
                    referencedEntities.parentIds.Add(project.ParentUID)
                    referencedEntities.projectsWithParents.Add(project)
                End If

            Next

            Return referencedEntities.GetDistinctReferences()

        End Function

        Private Sub SetEmployments(context As Entities, employmentIds As IEnumerable(Of Guid), projectsWithCreators As IEnumerable(Of TaskFolder), projectsWithOwners As IEnumerable(Of TaskFolder))

            ' Maps each employment ID to the Rufname of its employee; ToDictionary throws if the
            ' join yields the same employment ID twice.
            Dim employments = (From employment In context.ADR_BeschäftigungenSet
                               Join employee In context.ADRSet
                               On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                               Where employmentIds.Contains(employment.BeschäftigungUID)
                               Select employment.BeschäftigungUID,
                                   employee.Rufname).ToDictionary(Function(s) s.BeschäftigungUID, Function(s) s.Rufname)

            For Each project In projectsWithCreators
                ' VB passes the property ByRef with copy-back, so a creator missing from the map
                ' gets CreatorName set to Nothing rather than left unchanged.
                employments.TryGetValue(project.CreatorUID, project.CreatorName)
            Next

            For Each project In projectsWithOwners
                ' OwnerUID.Value cannot fail here because only folders with an owner were put in
                ' this list.
                employments.TryGetValue(project.OwnerUID.Value, project.OwnerName)
            Next

        End Sub

    End Class
End Namespace
