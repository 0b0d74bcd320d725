' Keeps a unit of work of user stories in memory and writes it to the Aufgabenmappen table, and
' reads stories back merged with that pending state. Add, MarkAsChanged and Delete only fill three
' pending sets; SaveChanges turns them into updates, removals and inserts on an Entities context
' and then clears them. Reads go through one projection that maps rows to UserStory objects and
' then fills in roadmap, goal, chapter, customer, project and employment names with one batch
' lookup per kind. A static cache, shared by every instance, lets GetUserStoryData answer for
' stories that are not yet in the database.
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement

Namespace TaskManagement
    <RepositoryComponent>
    Public Class UserStoryRepository
        Implements IUserStoryRepository, IDataComponent

        ''' <summary>
        ''' Each save or read calls the factory for a fresh Entities context and disposes it
        ''' afterwards, so no context outlives a single call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If (contextFactory Is Nothing) Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
        End Sub

        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Stories to insert on the next save; a story here is never also in _changed, because
        ''' MarkAsChanged ignores it and the insert carries its current values anyway.
        ''' </summary>
        Private _new As New HashSet(Of UserStory)
        Private _changed As New HashSet(Of UserStory)
        ''' <summary>
        ''' Only ids are kept for deletions, since SaveDeleted matches rows and task references by
        ''' key and needs no other story data.
        ''' </summary>
        Private _deleted As New HashSet(Of Guid)
        ''' <summary>
        ''' Shared by all instances, so a story added through one repository is visible to
        ''' GetUserStoryData called with any context until it is deleted or a ClearChanges drops it.
        ''' </summary>
        Private Shared _globalCache As New HashSet(Of UserStory)

        Public Sub Add(story As UserStory) Implements IUserStoryRepository.Add
            ' A null story or one already pending insert is ignored, so adding twice yields one
            ' insert.
            If (story IsNot Nothing AndAlso Not _new.Contains(story)) Then
                _new.Add(story)
                _globalCache.Add(story)
            End If
        End Sub

        Public Sub MarkAsChanged(story As UserStory) Implements IUserStoryRepository.MarkAsChanged
            ' Changes to a story pending insert are not recorded, because SaveNew reads the
            ' story's values when it runs.
            If (story IsNot Nothing AndAlso Not _new.Contains(story) AndAlso Not _changed.Contains(story)) Then
                _changed.Add(story)
            End If
        End Sub

        Public Sub Delete(story As UserStory) Implements IUserStoryRepository.Delete
            ' Remove returns True when the story was only pending insert; then dropping it is
            ' enough and no delete is recorded. Otherwise its id is queued for removal and any
            ' pending update is discarded.
            If (story IsNot Nothing AndAlso Not _new.Remove(story)) Then
                _deleted.Add(story.Id)
                _changed.Remove(story)
            End If
            ' The cache entry goes in both cases, so GetUserStoryData stops serving the in-memory
            ' name at once.
            If (story IsNot Nothing) Then _globalCache.Remove(story)
        End Sub

        Public Sub ClearChanges() Implements IUserStoryRepository.ClearChanges
            ' Only stories that were pending insert leave the cache; once saved they are found in
            ' the database by GetUserStoryData instead.
            _globalCache.RemoveWhere(Function(s) _new.Contains(s))

            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        ''' <summary>
        ''' If opening, staging or the context's SaveChanges throws, ClearChanges is not reached and
        ''' all pending sets stay as they were, so the save can be retried.
        ''' </summary>
        Public Sub SaveChanges() Implements IUserStoryRepository.SaveChanges
            Using entitiesContext = _contextFactory.Invoke()
                entitiesContext.Database.Connection.Open()

                SaveChanges(entitiesContext)

                entitiesContext.SaveChanges()

                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work on a context owned by the caller; it neither calls that
        ''' context's SaveChanges nor ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Updates are applied before removals and inserts. Delete already drops a story from
        ''' _changed, so the two sets never name the same story; empty sets cost no query.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then
                SaveChanged(context)
            End If

            If _deleted.Count > 0 Then
                SaveDeleted(context)
            End If

            If _new.Count > 0 Then
                SaveNew(context)
            End If
        End Sub

        Private Sub SaveNew(context As Entities)
            ' A story with an empty Id gets a new Guid on its entity only; the story object keeps
            ' Guid.Empty, so a later GetUserStory with that object's Id will not find the row.
            Dim userstories = _new.Select(Function(story) New Aufgabenmappen With {
                .MappeUID = If(story.Id = Guid.Empty, Guid.NewGuid, story.Id),
                .AufwandIntervall = story.ExpenditureIntervall,
                .BeschäftigungUID = story.EmploymentId,
                .Bezeichnung = story.Name,
                .ChapterUID = story.ChapterId,
                .ErstellerUID = story.CreatorId,
                .ErstelltAm = story.CreatedAt,
                .Farbe = story.Color,
                .GoalUID = story.GoalId,
                .KundeUID = story.CustomerId,
                .Markierung = story.Marker,
                .PlanAufwand = story.PlannedExpenditure,
                .PlanEnde = story.PlannedUntil,
                .PlanStart = story.PlannedFrom,
                .Prio = story.Priority,
                .ProjektUID = story.ProjectId,
                .RoadmapUID = story.RoadmapId,
                .SortId = story.SortId,
                .SortPrefix = story.SortPrefix,
                .StatusUID = story.StateId,
                .StoryId = story.StoryId,
                .Text = story.Text,
                .TypUID = story.TypeId,
                .Vorlage = story.Template
            })

            context.AufgabenmappenSet.AddRange(userstories)
        End Sub

        Private Sub SaveChanged(context As Entities)
            ' Loads all rows for the changed ids in one query and indexes them by MappeUID, so
            ' each story is matched without another round trip.
            Dim changedIds = _changed.Select(Function(s) s.Id)
            Dim stories = context.AufgabenmappenSet.Where(Function(s) changedIds.Contains(s.MappeUID)) _
                .ToDictionary(Function(k) k.MappeUID, Function(v) v)

            Dim story As Aufgabenmappen = Nothing
            For Each s In _changed
                ' A changed story whose Id has no row is skipped; nothing is inserted in its
                ' place.
                If stories.TryGetValue(s.Id, story) Then
                    With story
                        .AufwandIntervall = s.ExpenditureIntervall
                        .BeschäftigungUID = s.EmploymentId
                        .Bezeichnung = s.Name
                        .ChapterUID = s.ChapterId
                        .ErstellerUID = s.CreatorId
                        .ErstelltAm = s.CreatedAt
                        .Farbe = s.Color
                        .GoalUID = s.GoalId
                        .KundeUID = s.CustomerId
                        .Markierung = s.Marker
                        .PlanAufwand = s.PlannedExpenditure
                        .PlanEnde = s.PlannedUntil
                        .PlanStart = s.PlannedFrom
                        .Prio = s.Priority
                        .ProjektUID = s.ProjectId
                        .RoadmapUID = s.RoadmapId
                        .SortId = s.SortId
                        .SortPrefix = s.SortPrefix
                        .StatusUID = s.StateId
                        .StoryId = s.StoryId
                        .Text = s.Text
                        .TypUID = s.TypeId
                        .Vorlage = s.Template
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeleted(context As Entities)
            ' Tasks pointing at a deleted story get their MappeUID set to Nothing before the story
            ' rows are removed. Both steps are only tracked by the context until its SaveChanges
            ' runs.
            For Each story In context.TasksSet.Where(Function(s) s.MappeUID IsNot Nothing AndAlso _deleted.Contains(s.MappeUID.Value))
                story.MappeUID = Nothing
            Next

            context.AufgabenmappenSet.RemoveRange(context.AufgabenmappenSet _
                .Where(Function(s) _deleted.Contains(s.MappeUID)))
        End Sub

        Public Function GetUserStory(id As Guid) As UserStory Implements IUserStoryRepository.GetUserStory
            ' Pending inserts and updates win over the database. For an id queued for deletion
            ' story is Nothing here, so Nothing is returned without a query.
            Dim story As UserStory = _new.Union(_changed).FirstOrDefault(Function(s) s.Id = id)
            If (story IsNot Nothing OrElse _deleted.Contains(id)) Then
                Return story
            End If

            ' Opening the connection up front keeps one connection for the projection query and
            ' the name lookups that GetUserStories runs afterwards.
            Using context = _contextFactory.Invoke.SetAsReadOnly()
                context.Database.Connection.Open()

                Return GetUserStories(context, Function(s) s.Id = id).FirstOrDefault()
            End Using
        End Function

        Public Function GetRoadmapUserStories(roadmapId As Guid, goalIds As IEnumerable(Of Guid), chapterIds As IEnumerable(Of Guid)) As IList(Of UserStory) Implements IUserStoryRepository.GetRoadmapUserStories
            Using context = _contextFactory.Invoke.SetAsReadOnly()
                ' Ids of changed and deleted stories are excluded from the database read, so a
                ' story is never returned both from the database and from memory, and deleted ones
                ' not at all.
                Dim changedIds = _changed.Select(Function(s) s.Id).Union(_deleted)

                context.Database.Connection.Open()

                ' A persisted story matches when it belongs to the roadmap directly or through one
                ' of the given goals or chapters; the null checks keep stories without that
                ' reference out.
                Dim persisted = GetUserStories(context, Function(s) Not changedIds.Contains(s.Id) AndAlso
                           ((s.RoadmapId IsNot Nothing AndAlso s.RoadmapId = roadmapId) OrElse
                            (s.GoalId IsNot Nothing AndAlso goalIds.Contains(s.GoalId)) OrElse
                            (s.ChapterId IsNot Nothing AndAlso chapterIds.Contains(s.ChapterId))))

                ' Pending updates and inserts are filtered in memory with the same roadmap, goal
                ' and chapter test. They are returned as held, without the name lookups that
                ' persisted stories get.
                Dim changed = _changed.Union(_new).AsQueryable().Where(Function(s) s.RoadmapId = roadmapId OrElse
                           (s.GoalId IsNot Nothing AndAlso goalIds.Contains(s.GoalId)) OrElse
                           (s.ChapterId IsNot Nothing AndAlso chapterIds.Contains(s.ChapterId)))

                Return persisted.Union(changed).ToList()
            End Using
        End Function

        Public Function GetUserStories() As IList(Of UserStory) Implements IUserStoryRepository.GetUserStories
            Using context = _contextFactory.Invoke.SetAsReadOnly()
                ' Same exclusion as in GetRoadmapUserStories: the database supplies only stories
                ' with no pending update or deletion, and memory supplies the rest.
                Dim changedIds = _changed.Select(Function(s) s.Id).Union(_deleted)

                context.Database.Connection.Open()

                Dim persisted = GetUserStories(context, Function(s) Not changedIds.Contains(s.Id))
                Dim changed = _changed.Union(_new)

                Return persisted.Union(changed).ToList()
            End Using
        End Function

        ''' <summary>
        ''' The query is applied to the projected UserStory after Select, so filters are written
        ''' against UserStory properties and run in the database, not in memory.
        ''' </summary>
        Private Function GetUserStories(context As Entities, query As Expressions.Expression(Of Func(Of UserStory, Boolean))) As IList(Of UserStory)
            Dim stories = context.AufgabenmappenSet.Select(Function(story) New UserStory With {
                .ChapterId = story.ChapterUID,
                .Color = story.Farbe,
                .CreatedAt = story.ErstelltAm,
                .CreatorId = story.ErstellerUID,
                .CustomerId = story.KundeUID,
                .EmploymentId = story.BeschäftigungUID,
                .ExpenditureIntervall = story.AufwandIntervall,
                .GoalId = story.GoalUID,
                .Id = story.MappeUID,
                .Marker = story.Markierung,
                .Name = story.Bezeichnung,
                .PlannedFrom = story.PlanStart,
                .PlannedExpenditure = story.PlanAufwand,
                .PlannedUntil = story.PlanEnde,
                .Priority = story.Prio,
                .ProjectId = story.ProjektUID,
                .RoadmapId = story.RoadmapUID,
                .SortId = story.SortId,
                .SortPrefix = story.SortPrefix,
                .StateId = story.StatusUID,
                .StoryId = story.StoryId,
                .Template = story.Vorlage,
                .Text = story.Text,
                .Typ = story.Typ,
                .TypeId = story.TypUID
            }).Where(query).ToList()

            ' Names are filled in only for stories read here, with one batch query per reference
            ' kind rather than one per story.
            SetUserStoriesData(context, stories)

            Return stories
        End Function

        ''' <summary>
        ''' Groups the distinct referenced ids per kind together with the stories that carry them.
        ''' For example, two stories on roadmap R and one with no roadmap give RoadmapIds {R} and
        ''' two entries in StoriesWithRoadmap.
        ''' </summary>
        Private Function GetReferences(stories As IEnumerable(Of UserStory)) As References
            Dim refs As New References
            For Each story In stories
                If (story.RoadmapId IsNot Nothing) Then
                    refs.RoadmapIds.Add(story.RoadmapId)
                    refs.StoriesWithRoadmap.Add(story)
                End If

                If (story.GoalId IsNot Nothing) Then
                    refs.GoalIds.Add(story.GoalId)
                    refs.StoriesWithGoal.Add(story)
                End If

                If (story.ChapterId IsNot Nothing) Then
                    refs.ChapterIds.Add(story.ChapterId)
                    refs.StoriesWithChapter.Add(story)
                End If

                If (story.CustomerId IsNot Nothing) Then
                    refs.CustomerIds.Add(story.CustomerId)
                    refs.StoriesWithCustomer.Add(story)
                End If

                If (story.ProjectId IsNot Nothing) Then
                    refs.ProjectIds.Add(story.ProjectId)
                    refs.StoriesWithProject.Add(story)
                End If

                If (story.EmploymentId IsNot Nothing) Then
                    refs.EmploymentIds.Add(story.EmploymentId)
                    refs.StoriesWithEmployment.Add(story)
                End If
            Next

            Return refs
        End Function

        Private Sub SetUserStoriesData(context As Entities, stories As IEnumerable(Of UserStory))
            Dim refs = GetReferences(stories)

            SetRoadmapData(context, refs.RoadmapIds, refs.StoriesWithRoadmap)
            SetGoalData(context, refs.GoalIds, refs.StoriesWithGoal)
            SetChapterData(context, refs.ChapterIds, refs.StoriesWithChapter)
            SetCustomerData(context, refs.CustomerIds, refs.StoriesWithCustomer)
            SetProjectData(context, refs.ProjectIds, refs.StoriesWithProject)
            SetEmploymentData(context, refs.EmploymentIds, refs.StoriesWithEmployment)
        End Sub

        ''' <summary>
        ''' Stories whose roadmap id is missing from the lookup result keep their RoadmapName
        ''' unchanged. The other Set methods below follow the same pattern for their own reference
        ''' kind.
        ''' </summary>
        Private Sub SetRoadmapData(context As Entities, roadmapIds As IEnumerable(Of Guid), stories As IEnumerable(Of UserStory))
            Dim data = Roadmaps.RoadmapsRepository.GetRoadmapData(context, roadmapIds)
            Dim roadmapData As Roadmaps.RoadmapsRepository.RoadmapData = Nothing
            For Each story In stories
                ' Only stories with a non-null RoadmapId reach this loop, because GetReferences
                ' adds no others.
                If (data.TryGetValue(story.RoadmapId, roadmapData)) Then
                    story.RoadmapName = roadmapData.Name
                End If
            Next
        End Sub

        Private Sub SetGoalData(context As Entities, goalIds As IEnumerable(Of Guid), stories As IEnumerable(Of UserStory))
            Dim data = Roadmaps.Goals.GoalsRepository.GetGoalData(context, goalIds)
            Dim goalData As Roadmaps.Goals.GoalsRepository.GoalData = Nothing
            For Each story In stories
                If (data.TryGetValue(story.GoalId, goalData)) Then
                    story.GoalName = goalData.Name
                End If
            Next
        End Sub

        Private Sub SetChapterData(context As Entities, chapterIds As IEnumerable(Of Guid), stories As IEnumerable(Of UserStory))
            Dim data = Roadmaps.Chapters.ChaptersRepository.GetChapterData(context, chapterIds)
            Dim chapterData As Roadmaps.Chapters.ChaptersRepository.ChapterData = Nothing
            For Each story In stories
                If (data.TryGetValue(story.ChapterId, chapterData)) Then
                    story.ChapterName = chapterData.Name
                End If
            Next
        End Sub

        Private Sub SetCustomerData(context As Entities, customerIds As IEnumerable(Of Guid), stories As IEnumerable(Of UserStory))
            Dim data = CustomerManagement.CustomersRepository.GetCustomerData(context, customerIds)
            Dim customerData As CustomerManagement.CustomersRepository.CustomerData = Nothing
            For Each story In stories
                If (data.TryGetValue(story.CustomerId, customerData)) Then
                    story.CustomerName = customerData.Name
                End If
            Next
        End Sub

        Private Sub SetProjectData(context As Entities, projectIds As IEnumerable(Of Guid), stories As IEnumerable(Of UserStory))
            Dim data = CustomerManagement.CustomerProjectsRepository.GetProjectData(context, projectIds)
            Dim projectData As CustomerManagement.CustomerProjectsRepository.ProjectData = Nothing
            For Each story In stories
                If (data.TryGetValue(story.ProjectId, projectData)) Then
                    story.ProjectName = projectData.Name
                End If
            Next
        End Sub

        Private Sub SetEmploymentData(context As Entities, employmentIds As IEnumerable(Of Guid), stories As IEnumerable(Of UserStory))
            Dim data = Employees.EmploymentsRepository.GetEmploymentData(context, employmentIds)
            Dim employmentData As Employees.EmploymentsRepository.EmploymentData = Nothing
            For Each story In stories
                If (data.TryGetValue(story.EmploymentId, employmentData)) Then
                    story.EmploymentName = employmentData.Name
                End If
            Next
        End Sub

#Region "Reference Data"

        ''' <summary>
        ''' Cached stories take precedence over database rows. With ids {A, B} and A in the cache,
        ''' the database is queried for B only, and the result holds A with its in-memory name and
        ''' color and B from the table.
        ''' </summary>
        Public Shared Function GetUserStoryData(context As Entities, ids As IEnumerable(Of Guid)) As Dictionary(Of Guid, UserStoryData)
            Dim cachedStories = _globalCache.Where(Function(story) ids.Contains(story.Id)) _
                .Select(Function(story) New UserStoryData With {.Id = story.Id, .Name = story.Name, .Color = story.Color})
            Dim cachedIds = cachedStories.Select(Function(s) s.Id)

            ' Ids already served from the cache are left out of the query, so the two parts never
            ' share an id and ToDictionary gets one entry per id.
            Return context.AufgabenmappenSet.Where(Function(story) Not cachedIds.Contains(story.MappeUID) AndAlso
                                                         ids.Contains(story.MappeUID)) _
                .Select(Function(story) New UserStoryData With {.Id = story.MappeUID, .Color = story.Farbe, .Name = story.Bezeichnung}) _
                .ToList() _
                .Union(cachedStories) _
                .ToDictionary(Function(k) k.Id, Function(v) v)
        End Function

        ''' <summary>
        ''' Holds only the id, name and color that other repositories need to label a reference to a
        ''' story.
        ''' </summary>
        Public Class UserStoryData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Color As Integer
        End Class

        ''' <summary>
        ''' Each HashSet drops duplicate ids, so a roadmap shared by many stories is looked up once.
        ''' </summary>
        Private Class References
            Public Property RoadmapIds As New HashSet(Of Guid)
            Public Property GoalIds As New HashSet(Of Guid)
            Public Property ChapterIds As New HashSet(Of Guid)
            Public Property CustomerIds As New HashSet(Of Guid)
            Public Property ProjectIds As New HashSet(Of Guid)
            Public Property EmploymentIds As New HashSet(Of Guid)

            Public Property StoriesWithRoadmap As New HashSet(Of UserStory)
            Public Property StoriesWithGoal As New HashSet(Of UserStory)
            Public Property StoriesWithChapter As New HashSet(Of UserStory)
            Public Property StoriesWithCustomer As New HashSet(Of UserStory)
            Public Property StoriesWithProject As New HashSet(Of UserStory)
            Public Property StoriesWithEmployment As New HashSet(Of UserStory)
        End Class

#End Region

    End Class
End Namespace
