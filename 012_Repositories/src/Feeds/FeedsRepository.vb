' Reads and writes feeds for one employment's point of view, where feeds are stored as task rows
' of the feed kind. Add, Delete and MarkAsChanged put unsaved edits into three in-memory sets:
' changed feeds, deleted IDs and new feeds. The read methods lay these sets over the database
' query, so callers see their own pending work. Each database read starts from the private
' GetFeeds projection, filters it, materializes it and passes the list through
' SetAdditionalFeedData to attach stickers. SaveChanges applies changed, deleted and new feeds to
' one context, in that order, and empties the sets only after that context has saved.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Feeds
Imports Models.Repositories
Imports Part = HumanResourcesEnums.EmpfängerTypen
Imports LinkType = HumanResourcesEnums.EmpfängerLinkTypen

Namespace Feeds

    <RepositoryComponent>
    Partial Public Class FeedsRepository
        Implements IFeedsRepository, IDataComponent

        ''' <summary>
        ''' Each public method creates its own context from this factory and disposes it before
        ''' returning, so no context outlives a call.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Feeds edited in this session, matched by Feed's own equality and hash code; GetFeed and
        ''' GetFeedsWithCache return these instances in place of the database rows.
        ''' </summary>
        Private ReadOnly _changedFeeds As New HashSet(Of Feed)
        ''' <summary>
        ''' Only IDs are kept for deletions, so a deleted feed stays hidden from reads whichever
        ''' Feed instance was passed to Delete.
        ''' </summary>
        Private ReadOnly _deletedFeeds As New HashSet(Of Guid)
        ''' <summary>
        ''' Feeds added in this session that have no row yet; Delete removes a feed from here
        ''' instead of recording a deletion.
        ''' </summary>
        Private ReadOnly _newFeeds As New HashSet(Of Feed)

        Sub New(contextFactory As Func(Of Entities))
            ' A missing factory is rejected here rather than at the first read or save.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            Else
                _contextFactory = contextFactory
            End If
        End Sub

        Public Sub Add(item As Feed) Implements IFeedsRepository.Add
            ' A null item is ignored, and a feed that is already pending is not added twice.
            If item IsNot Nothing Then
                If Not _newFeeds.Contains(item) Then
                    _newFeeds.Add(item)
                End If

            End If
        End Sub

        Public Sub Delete(item As Feed) Implements IFeedsRepository.Delete
            ' Deleting a feed that only exists in this session just drops it from the new set, so
            ' nothing reaches the database; otherwise its ID is recorded. In both cases it leaves
            ' the changed set, so SaveChangedFeeds never updates a row that SaveDeletedFeeds
            ' removes. A second delete of the same ID does nothing.
            If item IsNot Nothing Then
                If Not _deletedFeeds.Contains(item.FeedUID) Then
                    If _newFeeds.Contains(item) Then
                        _newFeeds.Remove(item)
                    Else
                        _deletedFeeds.Add(item.FeedUID)
                    End If

                    _changedFeeds.Remove(item)
                End If

            End If
        End Sub

        Public Sub MarkAsChanged(item As Feed) Implements IFeedsRepository.MarkAsChanged
            ' A null item is ignored; marking the same feed twice keeps a single entry.
            If item IsNot Nothing Then
                If Not _changedFeeds.Contains(item) Then
                    _changedFeeds.Add(item)
                End If

            End If
        End Sub

        ''' <summary>
        ''' The lookup order is changed feeds, then new feeds, then the database unless the ID is
        ''' marked deleted. A deleted ID with no pending copy returns Nothing. Pending copies are
        ''' returned as they are, without reloading their stickers.
        ''' </summary>
        Public Function GetFeed(employmentUID As Guid, id As Guid) As Feed Implements IFeedsRepository.GetFeed
            Dim feed As Feed = _changedFeeds.FirstOrDefault(Function(x) x.FeedUID = id)
            If feed Is Nothing Then
                feed = _newFeeds.FirstOrDefault(Function(x) x.FeedUID = id)
            End If

            If feed Is Nothing AndAlso Not _deletedFeeds.Contains(id) Then
                Using context As Entities = _contextFactory()
                    ' FirstOrDefault yields Nothing for an unknown ID; SetAdditionalFeedData skips
                    ' null entries, so First then returns that Nothing instead of failing.
                    feed = GetFeeds(employmentUID, context).FirstOrDefault(Function(x) x.FeedUID = id)
                    feed = SetAdditionalFeedData(context, New List(Of Feed) From {feed}).First()
                End Using

            End If
            Return feed
        End Function

        Public Function GetItems(employmentUID As Guid, query As IQuery(Of Feed)) As IEnumerable(Of Feed) Implements IFeedsRepository.GetItems
            ' A null query is rejected; otherwise it is turned into an expression and read through
            ' the cache-aware GetFeeds.
            If query Is Nothing Then
                Throw New ArgumentNullException(NameOf(query))
            Else

                Return GetFeeds(employmentUID, query.AsExpression())
            End If
        End Function

        Public Function GetFeeds(employmentUID As Guid, ids As IEnumerable(Of Guid)) As IEnumerable(Of Feed) Implements IFeedsRepository.GetFeeds
            ' The IDs are captured in the expression tree and only enumerated when the query runs,
            ' where Contains becomes a list comparison.
            Dim filter As Expression(Of Func(Of Feed, Boolean)) = Function(x) ids.Contains(x.FeedUID)
            Return GetFeeds(employmentUID, filter)
        End Function

        Public Function GetFeeds(employmentUID As Guid, expression As Expression(Of Func(Of Feed, Boolean))) As IEnumerable(Of Feed)
            Using context As Entities = _contextFactory()
                Dim feeds As List(Of Feed)

                ' The merge path is only taken while any pending set is non-empty; otherwise the
                ' filter runs entirely in the database. Both paths end with stickers attached.
                If _changedFeeds.Count > 0 OrElse _deletedFeeds.Count > 0 OrElse _newFeeds.Count > 0 Then
                    feeds = GetFeedsWithCache(employmentUID, context, expression)
                Else
                    feeds = GetFeeds(employmentUID, context).Where(expression).ToList()
                End If

                Return SetAdditionalFeedData(context, feeds)
            End Using

        End Function


        Private Function GetFeedsWithCache(employmentUID As Guid, context As Entities, expression As Expression(Of Func(Of Feed, Boolean))) As List(Of Feed)
            ' Changed and deleted IDs are excluded from the database rows, so a changed feed is
            ' not returned twice and a deleted one never appears.
            Dim changedIDs = _changedFeeds.Select(Function(x) x.FeedUID).Union(_deletedFeeds)
            Dim feeds = GetFeeds(employmentUID, context).Where(Function(x) Not changedIDs.Contains(x.FeedUID)).Where(expression).ToList()
            ' The pending changed and new feeds are filtered in memory with the same expression
            ' and appended after the database rows. For example, if feed A is changed and still
            ' matches, database row A is skipped and the in-memory A comes last.
            Dim changedFeeds = _changedFeeds.Union(_newFeeds).AsQueryable().Where(expression)
            feeds.AddRange(changedFeeds)
            Return feeds
        End Function

        ''' <summary>
        ''' The feeds (tasks of kind 30) as the employment sees them: read when it holds a read mark
        ''' of the feed, on hold when that mark has a display state, answers counted over the
        ''' feeds of the thread.
        ''' </summary>
        Private Function GetFeeds(employmentUID As Guid, context As Entities) As IQueryable(Of Feed)
            ' The same feed-only query is reused below for the answers, so only feeds are counted
            ' as answers.
            Dim feeds = context.TasksSet.Where(Function(x) x.Art = HumanResourcesEnums.TaskArten.Feed)
            Dim marks = context.LesevermerkeSet
            ' Each Group Join with DefaultIfEmpty is a left join, so a feed without creator,
            ' customer, project, event, sprint, parent task or meeting is kept and the matching
            ' name fields are null. The meeting is reached through the TerminTasks link rows.
            ' Answers are all feeds whose StammTaskUID is this task, meaning the whole thread
            ' rather than only direct replies. LastAnswer casts to Date? so that Max gives Nothing
            ' when there are no answers. ReceiversHaveRead counts read marks by anyone other than
            ' the creator, and TaskKind is 0 when there is no parent task.
            Return From t In feeds
                   Group Join e In context.ADR_BeschäftigungenSet On t.ErstellerUID Equals e.BeschäftigungUID Into creators = Group
                   From creator In creators.DefaultIfEmpty()
                   Group Join c In context.KundenSet On t.KundeUID Equals c.KundeUID Into customers = Group
                   From customer In customers.DefaultIfEmpty()
                   Group Join p In context.KundenprojekteSet On t.KundenprojektUID Equals p.KundenprojektUID Into projects = Group
                   From project In projects.DefaultIfEmpty()
                   Group Join ev In context.EventsSet On t.EventUID Equals ev.EventUID Into events = Group
                   From [event] In events.DefaultIfEmpty()
                   Group Join s In context.SprintsSet On t.SprintUID Equals s.SprintUID Into sprints = Group
                   From sprint In sprints.DefaultIfEmpty()
                   Group Join pt In context.TasksSet On t.VorgängerUID Equals pt.TaskUID Into parents = Group
                   From parent In parents.DefaultIfEmpty()
                   Group Join ml In context.TerminTasksSet On t.TaskUID Equals ml.TaskUID Into meetingLinks = Group
                   From meetingLink In meetingLinks.DefaultIfEmpty()
                   Group Join m In context.TermineSet On meetingLink.TerminUID Equals m.TerminUID Into meetings = Group
                   From meeting In meetings.DefaultIfEmpty()
                   Let answers = feeds.Where(Function(a) a.StammTaskUID = t.TaskUID)
                   Select New Feed With {
                       .FeedUID = t.TaskUID,
                       .AnsweredFeedUID = t.ParentTaskUID,
                       .RootUID = t.StammTaskUID,
                       .AnswersVisibility = t.Privat,
                       .Color = t.Farbe,
                       .Deadline = t.Fälligkeit,
                       .Marker = t.Markierung,
                       .IsReadNoteRequired = t.NotificationLevel = 1,
                       .Text = t.Text,
                       .Title = t.Titel,
                       .CreatorUID = t.ErstellerUID,
                       .CreatedAt = t.ErstelltAm,
                       .CreatorName = creator.ADR.Rufname,
                       .CreatorShortname = creator.ADR.Kürzel,
                       .CreatorImage = creator.ADR.ADR_Fotos.FotoKlein,
                       .HasBeenRead = marks.Any(Function(r) r.LinkUID = t.TaskUID AndAlso r.BeschäftigungUID = employmentUID),
                       .IsOnHold = marks.Any(Function(r) r.LinkUID = t.TaskUID AndAlso r.BeschäftigungUID = employmentUID AndAlso r.Anzeigestatus <> 0),
                       .ReceiversHaveRead = marks.Count(Function(r) r.LinkUID = t.TaskUID AndAlso r.BeschäftigungUID <> t.ErstellerUID),
                       .Answers = answers.Count(),
                       .UnreadAnswers = answers.Count(Function(a) Not marks.Any(Function(r) r.LinkUID = a.TaskUID AndAlso r.BeschäftigungUID = employmentUID)),
                       .LastAnswer = answers.Max(Function(a) CType(a.ErstelltAm, Date?)),
                       .CustomerUID = t.KundeUID,
                       .CustomerName = customer.Bezeichnung,
                       .CustomerProjectUID = t.KundenprojektUID,
                       .CustomerProjectName = project.Bezeichnung,
                       .EventUID = t.EventUID,
                       .EventName = [event].Bezeichnung,
                       .SprintUID = t.SprintUID,
                       .SprintName = sprint.Bezeichnung,
                       .TaskUID = t.VorgängerUID,
                       .TaskName = parent.Titel,
                       .TaskKind = If(parent Is Nothing, 0, parent.Art),
                       .MeetingUID = meeting.TerminUID,
                       .MeetingName = meeting.Titel}
        End Function

        Private Function GetStickers(context As Entities, feedUIDs As IEnumerable(Of Guid)) As List(Of FeedSticker)
            ' The ID filter is part of the query, so only stickers of the given feeds are loaded.
            Return FeedStickersRepository.GetStickers(context).Where(Function(x) feedUIDs.Contains(x.FeedUID)).ToList()
        End Function

        Private Function SetAdditionalFeedData(context As Entities, feeds As List(Of Feed)) As List(Of Feed)
            ' An empty list returns at once without a sticker query. Any other list is changed in
            ' place and returned as the same instance, with null entries left in it.
            If feeds.Count = 0 Then
                Return feeds
            End If

            Dim feedUIDs = feeds.Where(Function(x) x IsNot Nothing).Select(Function(x) x.FeedUID).ToList()
            Dim stickers = GetStickers(context, feedUIDs)
            ' Stickers are grouped into a dictionary keyed by feed ID, so each feed finds its own
            ' list in one lookup.
            Dim stickerLookup = stickers.GroupBy(Function(x) x.FeedUID, Function(FeedUID, a) New With {
                                         .FeedUID = FeedUID,
                                         .Group = a
                                         }).ToDictionary(Function(x) x.FeedUID, Function(x) x.Group.ToList())

            For Each feed In feeds.Where(Function(x) x IsNot Nothing)
                ' A feed without stickers gets an empty list, never Nothing.
                feed.Stickers = If(stickerLookup.ContainsKey(feed.FeedUID), stickerLookup(feed.FeedUID), New List(Of FeedSticker))
            Next

            Return feeds
        End Function

        ''' <summary>
        ''' Works in three steps: choose threads from the flags, load their roots that the
        ''' employment wrote or received, then add answers inside the day range. The flags are
        ''' combined with OR. For example, with only includeUnreadFeeds set, every thread holding an
        ''' unread feed is chosen, whatever its date. The includeReadFeeds flag selects by creation
        ''' date in the range, not by read state.
        ''' </summary>
        Public Function GetEmploymentFeedsOfLastDays(employmentUID As Guid, includeUnreadFeeds As Boolean, includeFeedsOnHold As Boolean, includeReadFeeds As Boolean, startDay As Date, endDay As Date) As IEnumerable(Of Feed) Implements IFeedsRepository.GetEmploymentFeedsOfLastDays
            Try
                Using context As Entities = _contextFactory()
                    ' The connection is opened once, so the several queries below run on one open
                    ' connection.
                    context.Database.Connection.Open()

                    ' This is a deferred query of the employment's teams, embedded as a subquery
                    ' in groupLinks.
                    Dim groupIDs = context.ADR_TeamZuordnungenSet.Where(Function(x) x.BeschäftigungUID = employmentUID).Select(Function(x) x.TeamUID)
                    ' Feed IDs addressed to the employment directly (Part.Group with its own UID)
                    ' or to one of its teams (Part.Team), limited to the Gruppenbeschäftigung link
                    ' type.
                    Dim groupLinks = context.EmpfängerSet.Where(Function(x) ((x.EmpfängerTyp = Part.Group AndAlso x.EmpfängerUID = employmentUID) OrElse
                                                                             (x.EmpfängerTyp = Part.Team AndAlso groupIDs.Contains(x.EmpfängerUID))) AndAlso
                                                                              x.LinkType = LinkType.Gruppenbeschäftigung).Select(Function(x) x.LinkUID)

                    ' Each selected feed maps to its thread root: its RootUID, or its own ID when
                    ' it is a root. An unread answer under root R therefore pulls in thread R,
                    ' even if R itself is read and old.
                    Dim feedThreads = (From feed In GetFeeds(employmentUID, context)
                                       Where (includeReadFeeds AndAlso feed.CreatedAt >= startDay AndAlso feed.CreatedAt <= endDay) OrElse
                                             (includeFeedsOnHold AndAlso feed.IsOnHold) OrElse
                                             (includeUnreadFeeds AndAlso Not feed.HasBeenRead)).Select(Function(feed) If(feed.RootUID, feed.FeedUID)).Distinct()

                    ' Roots of the chosen threads, kept only when the employment created them or
                    ' received them; no date limit applies to roots.
                    Dim feeds As List(Of Feed) = GetFeeds(employmentUID, context).Where(Function(feed) feedThreads.Contains(feed.FeedUID) AndAlso
                                                                                                      (feed.CreatorUID = employmentUID OrElse groupLinks.Contains(feed.FeedUID))).ToList()

                    ' Of the loaded roots, answers are shown for those the employment created or
                    ' whose answer visibility is Alle; this in-memory list is sent into the next
                    ' query as constant IDs.
                    Dim visibleFeedIDs = feeds.Where(Function(x) x.CreatorUID = employmentUID OrElse x.AnswersVisibility = HumanResourcesEnums.FeedAntwortenSichtbarkeiten.Alle).Select(Function(x) x.FeedUID).AsQueryable()

                    ' Answers inside the day range whose root is visible, or that the employment
                    ' wrote itself. An answer whose root was not loaded above can only appear if
                    ' the employment is its author.
                    feeds.AddRange((From feed In GetFeeds(employmentUID, context)
                                    Where feed.RootUID IsNot Nothing AndAlso feedThreads.Contains(feed.RootUID.Value) AndAlso
                                          (visibleFeedIDs.Contains(feed.RootUID.Value) OrElse feed.CreatorUID = employmentUID) AndAlso
                                          feed.CreatedAt >= startDay AndAlso feed.CreatedAt <= endDay
                                    Select feed).ToList())

                    Return SetAdditionalFeedData(context, feeds)
                End Using
            Catch ex As Data.Entity.Core.EntityCommandExecutionException
                ' A database command failure yields an empty result instead of an error; any other
                ' exception is thrown again.
                Return {}
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetFeedConversation(employmentId As Guid, conversationPartnerEmploymentId As Guid, feedsOfLastDays As Integer) As IList(Of Feed) Implements IFeedsRepository.GetFeedConversation
            ' Loads the feeds exchanged between two employments since Date.Today minus
            ' feedsOfLastDays days, plus the roots of their threads. Because Date.Today has no
            ' time part, a value of 7 starts the window at midnight seven days ago.
            Using context As Entities = _contextFactory().SetAsReadOnly()
                context.Database.Connection.Open()
                Dim conversationStartDay As Date = Date.Today.AddDays(-feedsOfLastDays)

                ' Only feeds addressed directly to the employment count here; team addressing is
                ' not considered.
                Dim receivedFeedIDs = context.EmpfängerSet.Where(Function(x) x.EmpfängerTyp = Part.Group AndAlso x.EmpfängerUID = employmentId AndAlso
                                                                              x.LinkType = LinkType.Gruppenbeschäftigung).Select(Function(x) x.LinkUID)

                ' Incoming feeds are written by the partner and addressed to the employment.
                Dim incomingFeeds = From s In GetFeeds(employmentId, context)
                                    Where s.CreatorUID = conversationPartnerEmploymentId AndAlso receivedFeedIDs.Contains(s.FeedUID) AndAlso
                                          s.CreatedAt >= conversationStartDay

                Dim partnerReceivedFeedIDs = context.EmpfängerSet.Where(Function(x) x.EmpfängerTyp = Part.Group AndAlso x.EmpfängerUID = conversationPartnerEmploymentId AndAlso
                                                                                     x.LinkType = LinkType.Gruppenbeschäftigung).Select(Function(x) x.LinkUID)

                ' Outgoing feeds are written by the employment and addressed to the partner.
                Dim outgoingFeeds = From s In GetFeeds(employmentId, context)
                                    Where s.CreatorUID = employmentId AndAlso partnerReceivedFeedIDs.Contains(s.FeedUID) AndAlso
                                          s.CreatedAt >= conversationStartDay

                ' Both directions are reduced to distinct thread roots, as in
                ' GetEmploymentFeedsOfLastDays.
                Dim feedThreads = incomingFeeds.Union(outgoingFeeds).Select(Function(feed) If(feed.RootUID, feed.FeedUID)).Distinct()

                ' Roots are loaded without a date or recipient check, so an old root still heads a
                ' recent exchange.
                Dim conversationFeeds As List(Of Feed) = GetFeeds(employmentId, context).Where(Function(feed) feedThreads.Contains(feed.FeedUID)).ToList()

                Dim visibleFeedIDs = conversationFeeds.Where(Function(x) x.CreatorUID = employmentId OrElse x.AnswersVisibility = HumanResourcesEnums.FeedAntwortenSichtbarkeiten.Alle).Select(Function(x) x.FeedUID).AsQueryable()

                ' Answers are taken only from the incoming and outgoing feeds, so replies by third
                ' parties in the same thread are not included. Roots are not added again, because
                ' RootUID must be set.
                conversationFeeds.AddRange((From feed In incomingFeeds.Union(outgoingFeeds)
                                            Where feed.RootUID IsNot Nothing AndAlso feedThreads.Contains(feed.RootUID.Value) AndAlso
                                                  (visibleFeedIDs.Contains(feed.RootUID.Value) OrElse feed.CreatorUID = employmentId) AndAlso
                                                  feed.CreatedAt >= conversationStartDay
                                            Select feed).ToList())

                Return SetAdditionalFeedData(context, conversationFeeds)
            End Using
        End Function

        Public Sub ClearChanges() Implements IFeedsRepository.ClearChanges, IRepository.ClearChanges
            ' Drops all pending edits without touching the database; SaveChanges also calls this
            ' after a successful save.
            _changedFeeds.Clear()
            _deletedFeeds.Clear()
            _newFeeds.Clear()
        End Sub

        Public Sub SaveChanges() Implements IFeedsRepository.SaveChanges, IRepository.SaveChanges
            ' With nothing pending, no context is created. If context.SaveChanges throws,
            ' ClearChanges is never reached, so the pending sets survive.
            If _changedFeeds.Count <> 0 OrElse _deletedFeeds.Count <> 0 OrElse _newFeeds.Count <> 0 Then
                Using context As Entities = _contextFactory()
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    context.SaveChanges()
                    ClearChanges()
                End Using
            End If
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' Applies the pending edits to a shared context without saving or clearing them; the
            ' caller has to save that context and then call ClearChanges, or a later save repeats
            ' the same edits.
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Changed, deleted and new feeds are applied in that order. Delete has already removed
            ' a feed from the changed set, so one feed is never both updated and removed.
            If _changedFeeds.Count > 0 Then
                SaveChangedFeeds(context)
            End If

            If _deletedFeeds.Count > 0 Then
                SaveDeletedFeeds(context)
            End If

            If _newFeeds.Count > 0 Then
                SaveNewFeeds(context)
            End If

        End Sub

        Private Sub SaveChangedFeeds(context As Entities)
            Dim changedIds = _changedFeeds.Select(Function(x) x.FeedUID)
            ' Rows are keyed by task ID; a changed feed whose row no longer exists is skipped
            ' without error.
            Dim dbTasks = context.TasksSet.Where(Function(x) changedIds.Contains(x.TaskUID)).ToDictionary(Function(x) x.TaskUID, Function(x) x)
            ' Meeting links of all changed feeds are loaded in one query and handed to
            ' UpdateFeedMeeting for each feed.
            Dim terminTasks = context.TerminTasksSet.Where(Function(x) changedIds.Contains(x.TaskUID)).ToList()
            Dim dbTask As Tasks = Nothing

            For Each changedFeed In _changedFeeds
                If dbTasks.TryGetValue(changedFeed.FeedUID, dbTask) Then
                    ' The kind is set back to feed, so the row stays visible to GetFeeds.
                    dbTask.Art = HumanResourcesEnums.TaskArten.Feed
                    dbTask.ErstellerUID = changedFeed.CreatorUID
                    dbTask.ErstelltAm = changedFeed.CreatedAt
                    dbTask.Fälligkeit = changedFeed.Deadline
                    dbTask.Farbe = changedFeed.Color
                    dbTask.KundeUID = changedFeed.CustomerUID
                    dbTask.KundenprojektUID = changedFeed.CustomerProjectUID
                    dbTask.Markierung = changedFeed.Marker
                    ' Only NotificationLevel 1 reads back as true in GetFeeds, so the flag is
                    ' stored as 1 or 0.
                    dbTask.NotificationLevel = If(changedFeed.IsReadNoteRequired, 1, 0)
                    dbTask.ParentTaskUID = changedFeed.AnsweredFeedUID
                    dbTask.Privat = changedFeed.AnswersVisibility
                    dbTask.StammTaskUID = changedFeed.RootUID
                    dbTask.TaskUID = changedFeed.FeedUID
                    dbTask.Text = changedFeed.Text
                    dbTask.Titel = changedFeed.Title
                    dbTask.VorgängerUID = changedFeed.TaskUID
                    dbTask.SprintUID = changedFeed.SprintUID

                    UpdateFeedMeeting(context, terminTasks, changedFeed)
                End If
            Next
        End Sub

        Private Sub UpdateFeedMeeting(context As Entities, meetingLinks As List(Of TerminTasks), feed As Feed)
            ' Without a meeting, every link of this feed is removed. With one, the first existing
            ' link is pointed at the new meeting if it differs, or a link with a fresh
            ' ZuordnungUID is added.
            If feed.MeetingUID Is Nothing Then
                context.TerminTasksSet.RemoveRange(meetingLinks.Where(Function(x) x.TaskUID = feed.FeedUID))
            Else
                Dim meetingLink = meetingLinks.FirstOrDefault(Function(x) x.TaskUID = feed.FeedUID)
                If meetingLink Is Nothing Then
                    context.TerminTasksSet.Add(New TerminTasks With {
                                     .TaskUID = feed.FeedUID,
                                     .TerminUID = feed.MeetingUID.Value,
                                     .ZuordnungUID = Guid.NewGuid()
                                     })
                ElseIf meetingLink.TerminUID <> feed.MeetingUID.Value Then
                    meetingLink.TerminUID = feed.MeetingUID.Value
                End If
            End If
        End Sub

        Private Sub SaveDeletedFeeds(context As Entities)
            ' Rows are loaded and then removed; IDs that have no row are ignored.
            context.TasksSet.RemoveRange(context.TasksSet.Where(Function(x) _deletedFeeds.Contains(x.TaskUID)).ToList())
        End Sub

        Private Sub SaveNewFeeds(context As Entities)
            ' The row takes the feed's own FeedUID as its key, so the ID the caller assigned is
            ' the one later reads return; Prio is always 1.
            Dim newTasks As New List(Of Tasks)
            Dim newTermins As New List(Of TerminTasks)

            For Each feed In _newFeeds
                newTasks.Add(New Tasks With {
                             .Art = HumanResourcesEnums.TaskArten.Feed,
                             .ErstellerUID = feed.CreatorUID,
                             .ErstelltAm = feed.CreatedAt,
                             .EventUID = feed.EventUID,
                             .Fälligkeit = feed.Deadline,
                             .Farbe = feed.Color,
                             .KundeUID = feed.CustomerUID,
                             .KundenprojektUID = feed.CustomerProjectUID,
                             .Markierung = feed.Marker,
                             .NotificationLevel = If(feed.IsReadNoteRequired, 1, 0),
                             .ParentTaskUID = feed.AnsweredFeedUID,
                             .Prio = 1,
                             .Privat = feed.AnswersVisibility,
                             .StammTaskUID = feed.RootUID,
                             .TaskUID = feed.FeedUID,
                             .Text = feed.Text,
                             .Titel = feed.Title,
                             .VorgängerUID = feed.TaskUID,
                             .SprintUID = feed.SprintUID
                             }
                         )


                ' A meeting link row is created only when the feed names a meeting.
                If feed.MeetingUID IsNot Nothing Then
                    newTermins.Add(New TerminTasks With {
                             .TaskUID = feed.FeedUID,
                                   .TerminUID = feed.MeetingUID.Value,
                                   .ZuordnungUID = Guid.NewGuid()
                                   }
                                  )

                End If
            Next

            ' The rows are only added to the context and are written when the caller saves it.
            context.TasksSet.AddRange(newTasks)
            context.TerminTasksSet.AddRange(newTermins)
        End Sub

    End Class
End Namespace
