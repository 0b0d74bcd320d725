' Keeps chapters, which are stored as rows of EpicsSet, and buffers every add, change and delete
' in memory until a save writes them through Entity Framework. SaveChanges stages the buffered
' updates, deletions and inserts on one context, and the parameterless overload also commits and
' then clears the buffers. The read methods query the non-cancelled rows, leave out any row whose
' id is pending as changed or deleted, and then append the pending new and changed chapters, so
' callers see their own uncommitted edits. Chapters loaded from the database are then filled with
' display names and colors through batched lookups on related data, one query per kind of
' reference.
Imports System.Data.Entity
Imports System.Linq.Enumerable
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Extensions.EntitiesContextExtensions
Imports Models.Roadmaps.Chapters
Imports StringMethods.UnicodeConverter
Imports HumanResourcesEnums
Imports Repositories.Common
Imports Repositories.Employees
Imports Repositories.Roadmaps.Goals
Imports Repositories.TaskManagement

Namespace Roadmaps.Chapters
    <RepositoryComponent>
    Public Class ChaptersRepository
        Implements IDataComponent, IChapterRepository

        ''' <summary>
        ''' Each public operation creates its own context from this factory and disposes it on exit,
        ''' so no context outlives a call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Chapters added since the last save or clear, inserted as a whole by SaveNew.
        ''' </summary>
        Private _new As HashSet(Of Chapter) = New HashSet(Of Chapter)
        ''' <summary>
        ''' Chapters already stored whose current values must overwrite their row on save.
        ''' </summary>
        Private _changed As HashSet(Of Chapter) = New HashSet(Of Chapter)
        ''' <summary>
        ''' Only ids are kept for deletions, because SaveDeleted matches rows by EpicUID and needs
        ''' no other values.
        ''' </summary>
        Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)

        Public Sub Add(chapter As Chapter) Implements IChapterRepository.Add
            If chapter IsNot Nothing AndAlso Not _new.Contains(chapter) Then _new.Add(chapter)
        End Sub
        Public Sub MarkAsChanged(chapter As Chapter) Implements IChapterRepository.MarkAsChanged
            ' A chapter still pending as new is not recorded as changed, because its insert
            ' already carries its current values.
            If chapter IsNot Nothing AndAlso Not _new.Contains(chapter) AndAlso Not _changed.Contains(chapter) Then _changed.Add(chapter)
        End Sub
        Public Sub Delete(chapter As Chapter) Implements IChapterRepository.Delete
            ' Remove returns True when the chapter was only pending as new, so it is simply
            ' dropped and never reaches the database. Otherwise its id is queued for deletion and
            ' any pending update for it is discarded.
            If chapter IsNot Nothing AndAlso Not _new.Remove(chapter) Then
                _deleted.Add(chapter.Id)
                _changed.Remove(chapter)
            End If
        End Sub
        Public Sub ClearChanges() Implements IChapterRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub
        Public Sub SaveChanges() Implements IChapterRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection by hand keeps it open for the whole context, so the
                ' lookups and the commit below share one connection.
                context.Database.Connection.Open()
                SaveChanges(context)
                ' The buffers are cleared only after this commit returns, so if it throws they
                ' stay intact and the save can be retried.
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub
        ''' <summary>
        ''' Only stages the pending work on the caller's context. It neither commits nor clears the
        ''' buffers, so both are left to the caller.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub
        Public Sub SaveChanges(context As Entities)
            ' The three steps only queue operations on the context, and nothing is written until
            ' its SaveChanges runs, so they commit together. Each step is skipped when its set is
            ' empty, which saves a query.
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)
            If _new.Count > 0 Then SaveNew(context)
        End Sub
        Private Sub SaveNew(context As Entities)
            ' Each pending chapter becomes a new Epics entity with every mapped field copied, and
            ' AddRange marks them all for insertion in one call.
            context.EpicsSet.AddRange(
                _new.Select(Function(chapter) New Epics With {
                    .Bezeichnung = chapter.Name,
                    .EpicUID = chapter.Id,
                    .Farbe = chapter.Color,
                    .Hinweis = chapter.Note,
                    .Kürzel = chapter.Shortname,
                    .ParentEpicUID = chapter.ParentId,
                    .ProjektUID = chapter.ProjectId,
                    .SortId = chapter.SortId,
                    .StammEpicUID = chapter.RootId,
                    .Ende = chapter.Until,
                    .ErstellerUID = chapter.CreatorId,
                    .ErstelltAm = chapter.CreatedAt,
                    .GoalUID = chapter.GoalId,
                    .GruppeUID = chapter.GroupId,
                    .KategorieUID = chapter.CategoryId,
                    .Markierung = chapter.Marker,
                    .PlanEnde = chapter.PlannedUntil,
                    .PlanStart = chapter.PlannedFrom,
                    .Prio = chapter.Priority,
                    .Start = chapter.From,
                    .StatusUID = chapter.StateId,
                    .TypUID = chapter.TypeId}))


        End Sub
        Private Sub SaveChanged(context As Entities)
            Dim changedIds = _changed.Select(Function(s) s.Id)
            ' Loads every affected row in one query and keys it by EpicUID. The rows are tracked
            ' by the context, so the assignments below are written on commit.
            Dim data = context.EpicsSet.
                Where(Function(s) changedIds.Contains(s.EpicUID)).
                ToDictionary(Function(k) k.EpicUID, Function(v) v)

            Dim entry As Epics = Nothing
            For Each item In _changed
                ' A changed chapter whose row no longer exists is skipped silently, so nothing is
                ' inserted in its place.
                If data.TryGetValue(item.Id, entry) Then
                    With entry
                        ' Daten aktualisieren
                        .Bezeichnung = item.Name
                        .EpicUID = item.Id
                        .Farbe = item.Color
                        .Hinweis = item.Note
                        .Kürzel = item.Shortname
                        .ParentEpicUID = item.ParentId
                        .ProjektUID = item.ProjectId
                        .SortId = item.SortId
                        .StammEpicUID = item.RootId
                        .Ende = item.Until
                        .ErstellerUID = item.CreatorId
                        .ErstelltAm = item.CreatedAt
                        .GoalUID = item.GoalId
                        .GruppeUID = item.GroupId
                        .KategorieUID = item.CategoryId
                        .Markierung = item.Marker
                        .PlanEnde = item.PlannedUntil
                        .PlanStart = item.PlannedFrom
                        .Prio = item.Priority
                        .Start = item.From
                        .StatusUID = item.StateId
                        .TypUID = item.TypeId

                    End With
                End If
            Next
        End Sub
        Private Sub SaveDeleted(context As Entities)
            ' Removes the stored rows outright, with no Storno filter. Ids that match no row are
            ' ignored.
            context.EpicsSet.RemoveRange(context.EpicsSet.Where(Function(s) _deleted.Contains(s.EpicUID)))
        End Sub

        Public Function GetChapter(id As Guid) As Chapter Implements IChapterRepository.GetChapter
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                Dim ret As Chapter = Nothing
                ' A pending new or changed chapter with this id takes priority over the stored
                ' row, so unsaved edits are returned.
                If Not Union(_new, _changed).TryGetValue(Function(s) s.Id = id, ret) Then
                    ' Ids queued for deletion are excluded, and FirstOrDefault yields Nothing when
                    ' no non-cancelled row matches.
                    Return GetChapters(context, Function(s) Not _deleted.Contains(s.Id) AndAlso s.Id = id).FirstOrDefault
                Else
                    Return ret
                End If
            End Using
        End Function
        Public Function GetChapters() As IList(Of Chapter) Implements IChapterRepository.GetChapters
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                ' Stored rows for changed or deleted chapters are skipped. Changed ones are added
                ' back from memory below, and deleted ones disappear.
                Dim ignore = Union(_changed.Select(Function(s) s.Id), _deleted)

                ' Example: rows A, B and C are stored, B is changed, C is deleted and D is new.
                ' The query returns A, and the unions add D and the edited B, giving A, D, B.
                Dim result = GetChapters(context, Function(s) Not ignore.Contains(s.Id))
                ' Noch neue und bearbeitete hinzufügen
                Return Union(Union(result, _new), _changed).ToList()
            End Using
        End Function
        Public Function GetGoalsChapters(goalIds As IEnumerable(Of Guid)) As IList(Of Chapter) Implements IChapterRepository.GetGoalsChapters
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                Dim ignore = Union(_changed.Select(Function(s) s.Id), _deleted)

                ' goalIds is used both inside the database predicate and again in memory below, so
                ' it is enumerated more than once.
                Dim result = GetChapters(context,
                                         Function(s) s.GoalId Is Nothing = False AndAlso
                                                     goalIds.Contains(s.GoalId.Value) AndAlso
                                                     Not ignore.Contains(s.Id)
                                        )
                ' Noch neue und bearbeitete hinzufügen
                Return Union(result,
                             Union(_new, _changed).AsQueryable.Where(
                                Function(s) s.GoalId Is Nothing = False AndAlso
                                            goalIds.Contains(s.GoalId.Value))
                            ).ToList

            End Using
        End Function
        Public Function GetGoalChapters(goalId As Guid) As IList(Of Chapter) Implements IChapterRepository.GetGoalChapters
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                Dim ignore = Union(_changed.Select(Function(s) s.Id), _deleted)

                ' Same approach as GetGoalsChapters, but compares against a single goal id.
                Dim result = GetChapters(context,
                                         Function(s) s.GoalId Is Nothing = False AndAlso
                                                     s.GoalId.Value = goalId AndAlso
                                                     Not ignore.Contains(s.Id)
                                        )
                ' Noch neue und bearbeitete hinzufügen
                Return Union(result,
                                Union(_new, _changed).AsQueryable.Where(
                                    Function(s) s.GoalId Is Nothing = False AndAlso
                                                s.GoalId.Value = goalId)
                             ).ToList

            End Using
        End Function

        ''' <summary>
        ''' The caller's predicate is written against Chapter properties. Because it is applied to
        ''' the projected query, Entity Framework translates it into SQL through the mapping below
        ''' instead of filtering in memory.
        ''' </summary>
        Private Function GetChapters(context As Entities, query As Expression(Of Func(Of Chapter, Boolean))) As IList(Of Chapter)

            ' Cancelled rows (Storno True) never reach any read method. A ProjektUID equal to
            ' Guid.Empty is read back as no project, so such chapters also skip the project-name
            ' lookup.
            Dim result = (From chap In context.EpicsSet
                          Where chap.Storno = False
                          Select New Chapter With {
                            .Color = chap.Farbe,
                            .Id = chap.EpicUID,
                            .Name = chap.Bezeichnung,
                            .Note = chap.Hinweis,
                            .ParentId = chap.ParentEpicUID,
                            .ProjectId = If(chap.ProjektUID = Guid.Empty, Nothing, chap.ProjektUID),
                            .RootId = chap.StammEpicUID,
                            .Shortname = chap.Kürzel,
                            .SortId = chap.SortId,
                            .CategoryId = chap.KategorieUID,
                            .CreatedAt = chap.ErstelltAm,
                            .CreatorId = chap.ErstellerUID,
                            .From = chap.Start,
                            .GoalId = chap.GoalUID,
                            .GroupId = chap.GruppeUID,
                            .Marker = chap.Markierung,
                            .PlannedFrom = chap.PlanStart,
                            .PlannedUntil = chap.PlanEnde,
                            .Priority = chap.Prio,
                            .StateId = chap.StatusUID,
                            .TypeId = chap.TypUID,
                            .Until = chap.Ende}).Where(query).ToList

            ' Fills in the display names after the list is materialized, which costs one extra
            ' query per reference kind.
            SetChapterData(context, result)
            Return result
        End Function

        Private Sub SetChapterData(context As Entities, chapters As IEnumerable(Of Chapter))

            Dim refs = GetChapterReferences(chapters)
            SetParents(context, refs.ParentIds, refs.ChaptersWithParent)
            SetProjects(context, refs.ProjectIds, refs.ChaptersWithProject)
            ' Every chapter is passed here rather than a filtered set, because CreatorId is
            ' collected unconditionally for each chapter.
            SetEmployments(context, refs.EmploymentIds, chapters)
            SetGoals(context, refs.GoalIds, refs.ChaptersWithGoal)
            SetCategories(context, refs.CategoryIds, refs.ChaptersWithCategory)
            SetGroups(context, refs.GroupIds, refs.ChaptersWithGroup)

        End Sub
        ''' <summary>
        ''' The HashSets merge repeated ids. For example, ten chapters under two parents leave two
        ''' ids in ParentIds, so the parent lookup asks for only those two.
        ''' </summary>
        Private Function GetChapterReferences(chapters As IEnumerable(Of Chapter)) As ChapterReferences
            Dim refs As New ChapterReferences
            For Each chap In chapters

                ' Antragsteller
                refs.EmploymentIds.Add(chap.CreatorId)

                ' Eltern-Kapitel
                If chap.ParentId IsNot Nothing Then
                    refs.ParentIds.Add(chap.ParentId.Value)
                    refs.ChaptersWithParent.Add(chap)
                End If

                ' Projekt
                If chap.ProjectId IsNot Nothing Then
                    refs.ProjectIds.Add(chap.ProjectId.Value)
                    refs.ChaptersWithProject.Add(chap)
                End If

                ' Goal
                If chap.GoalId IsNot Nothing Then
                    refs.GoalIds.Add(chap.GoalId.Value)
                    refs.ChaptersWithGoal.Add(chap)
                End If

                ' Kategorie
                If chap.CategoryId IsNot Nothing Then
                    refs.CategoryIds.Add(chap.CategoryId.Value)
                    refs.ChaptersWithCategory.Add(chap)
                End If

                ' Gruppe
                If chap.GroupId IsNot Nothing Then
                    refs.GroupIds.Add(chap.GroupId.Value)
                    refs.ChaptersWithGroup.Add(chap)
                End If

            Next chap
            Return refs
        End Function
        Private Sub SetParents(context As Entities, parentIds As IEnumerable(Of Guid), chapters As IEnumerable(Of Chapter))
            ' Uses GetChapterData, which has no Storno filter, so a cancelled parent still
            ' supplies its name.
            Dim parents = GetChapterData(context, parentIds)
            Dim data As ChapterData = Nothing
            For Each chapter In chapters
                ' Eltern-Name setzen
                If parents.TryGetValue(chapter.ParentId, data) Then chapter.ParentName = data.Name
            Next
        End Sub
        Private Sub SetProjects(context As Entities, projectIds As IEnumerable(Of Guid), chapters As IEnumerable(Of Chapter))
            ' Project names come from the folder data keyed by id. Chapters whose project is not
            ' found keep no ProjectName.
            Dim projects = FoldersRepository.GetFolderData(context, projectIds)
            Dim data As FoldersRepository.FolderData = Nothing
            For Each chapter In chapters
                ' Projekt-Namen setzen
                If projects.TryGetValue(chapter.ProjectId, data) Then chapter.ProjectName = data.Name
            Next
        End Sub
        Private Sub SetEmployments(context As Entities, employmentIds As IEnumerable(Of Guid), chaptersWithCreator As IEnumerable(Of Chapter))
            Dim creators = EmploymentsRepository.GetEmploymentData(context, employmentIds)
            Dim data As EmploymentsRepository.EmploymentData = Nothing
            For Each chapter In chaptersWithCreator
                ' Ersteller-Werte setzen
                If creators.TryGetValue(chapter.CreatorId, data) Then
                    chapter.CreatorName = data.Name
                End If
            Next
        End Sub
        Private Sub SetGoals(context As Entities, goalIds As IEnumerable(Of Guid), chapters As IEnumerable(Of Chapter))
            Dim goals = GoalsRepository.GetGoalData(context, goalIds)
            Dim data As GoalsRepository.GoalData = Nothing
            For Each chapter In chapters
                ' Goal-Werte setzen
                If goals.TryGetValue(chapter.GoalId, data) Then
                    chapter.GoalName = data.Name
                End If
            Next
        End Sub
        Private Sub SetCategories(context As Entities, categoryIds As IEnumerable(Of Guid), chapters As IEnumerable(Of Chapter))
            Dim categories = CategoriesRepository.GetCategoryData(context, categoryIds)
            Dim data As CategoriesRepository.CategoryData = Nothing
            For Each chapter In chapters
                ' Category-Werte setzen
                If categories.TryGetValue(chapter.CategoryId, data) Then
                    chapter.CategoryName = data.Name
                    chapter.CategoryColor = data.Color
                End If
            Next
        End Sub
        Private Sub SetGroups(context As Entities, groupIds As IEnumerable(Of Guid), chapters As IEnumerable(Of Chapter))
            Dim groups = GroupsRepository.GetGroupData(context, groupIds)
            Dim data As GroupsRepository.GroupData = Nothing
            For Each chapter In chapters
                ' Gruppen-Werte setzen
                If groups.TryGetValue(chapter.GroupId, data) Then
                    chapter.GroupName = data.Name
                    chapter.GroupColor = data.Color
                End If
            Next
        End Sub

        ''' <summary>
        ''' Pairs each kind of referenced id with the chapters that carry it, so each Set method
        ''' runs one lookup and updates only the chapters that need it.
        ''' </summary>
        Private Class ChapterReferences
            Property ParentIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Property ProjectIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Property EmploymentIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Property GoalIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Property CategoryIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Property GroupIds As HashSet(Of Guid) = New HashSet(Of Guid)
            Property ChaptersWithParent As HashSet(Of Chapter) = New HashSet(Of Chapter)
            Property ChaptersWithProject As HashSet(Of Chapter) = New HashSet(Of Chapter)
            Property ChaptersWithGoal As HashSet(Of Chapter) = New HashSet(Of Chapter)
            Property ChaptersWithCategory As HashSet(Of Chapter) = New HashSet(Of Chapter)
            Property ChaptersWithGroup As HashSet(Of Chapter) = New HashSet(Of Chapter)
        End Class
        ''' <summary>
        ''' A lightweight projection of a chapter row that other code can use to show names and
        ''' colors without loading full chapters.
        ''' </summary>
        Public Class ChapterData
            Property Id As Guid
            Property Name As String
            Property Color As Integer
        End Class

        ''' <summary>
        ''' A Shared method, so it needs only a context and no repository instance. Ids without a
        ''' row are simply absent from the result, and ToDictionary throws if two rows share an
        ''' EpicUID.
        ''' </summary>
        Public Shared Function GetChapterData(context As Entities, chapterIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, ChapterData)
            Return (From chapter In context.EpicsSet
                    Where chapterIds.Contains(chapter.EpicUID)
                    Select New ChapterData With {.Id = chapter.EpicUID, .Name = chapter.Bezeichnung, .Color = chapter.Farbe}
                   ).ToDictionary(Function(k) k.Id, Function(v) v)
        End Function


    End Class

End Namespace
