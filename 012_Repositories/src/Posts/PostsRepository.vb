' Stores and reads discussion posts attached to times, schedules, meetings or an employee, and
' keeps new and edited work in memory until a save. CreateRootPost, the base class's _added and
' _changed collections and AddPostReceiver queue work. SaveChanges opens one context, stages every
' queue in it, commits with context.SaveChanges and only then empties the queues through
' ClearChanges. Reads first resolve a link to its root post, through a link table or, for smart
' posts, the post row itself. They then load the posts whose RootUID is that root, with creator
' and receiver names, overlay pending local posts, and attach link types and read receipts. Each
' public call creates and disposes its own context from the factory.
Imports Lorvator
Imports Lorvator.DataModels.HumanResources

Namespace Posts
<RepositoryComponent()>
Public Class PostsRepository
  Inherits RepositoryBase(Of Models.Posts.Post)
  Implements Models.Posts.IPostsRepository
  ''' <summary>
  ''' Called once per public operation, and each context it returns is disposed at the end of that
  ''' operation, so no entity tracking carries over between calls.
  ''' </summary>
  Private _contextFactory As Func(Of Entities)
  ''' <summary>
  ''' Pending root post rows from CreateRootPost. Together with the three link sets below they stay
  ''' in memory until SaveChanges and are emptied only by ClearChanges.
  ''' </summary>
  Private ReadOnly _newPosts As New HashSet(Of DataModels.HumanResources.Posts)
  Private ReadOnly _newTimePosts As New HashSet(Of DataModels.HumanResources.PostZeiten)
  Private ReadOnly _newPlanPosts As New HashSet(Of DataModels.HumanResources.PostPläne)
  Private ReadOnly _newMeetingPosts As New HashSet(Of DataModels.HumanResources.PostTermine)
  ''' <summary>
  ''' Shared empty result that the private GetPosts returns when there are no root ids; it is built
  ''' once in the constructor.
  ''' </summary>
  Private ReadOnly _emptyPostQueryable As IQueryable(Of Models.Posts.Post)
  ''' <summary>
  ''' Read receipts queued by AddPostReceiver and written as PostLesevermerke rows by
  ''' SaveNewPostReceivers.
  ''' </summary>
  Private ReadOnly _newPostReceiver As New HashSet(Of Models.Posts.ReceiverEmployment)

  ''' <summary>
  ''' Pairs a root post's id with the link type through which it was found; FillLinkTypes copies
  ''' that type onto each post under the root.
  ''' </summary>
  Private Class RootPost
    Public Property RootId As Guid
    Public Property LinkType As Models.Posts.PostLinkType
  End Class


  Public Sub New(contextFactory As Func(Of Entities))
    If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
    _contextFactory = contextFactory
    _emptyPostQueryable = New List(Of Models.Posts.Post)().AsQueryable
  End Sub


  Public Overrides Sub SaveChanges() Implements Models.Posts.IPostsRepository.SaveChanges
    Using context = _contextFactory()
      ' Opening the connection explicitly keeps one connection open for the whole context, so the
      ' lookup in SaveChanged and the final write share it instead of each opening and closing
      ' their own.
      context.Database.Connection.Open()
      ' Only stages inserts and updates in the context; nothing reaches the database until
      ' context.SaveChanges on the next line.
      SaveChanges(context)
      context.SaveChanges()
      ' Cleared only after the database accepted the save, so a failed save keeps the pending
      ' work for another attempt.
      ClearChanges()
    End Using
  End Sub


  ''' <summary>
  ''' Drops all pending work, including the base class's _added, _changed and _deleted collections.
  ''' SaveChanges calls it after a successful commit, and callers can call it to discard their
  ''' edits.
  ''' </summary>
  Public Overrides Sub ClearChanges()
    _newPosts.Clear()
    _newTimePosts.Clear()
    _newPlanPosts.Clear()
    _newMeetingPosts.Clear()
    _added.Clear()
    _changed.Clear()
    _deleted.Clear()
    _newPostReceiver.Clear()
  End Sub


  ''' <summary>
  ''' Stages the queued work in the given context without committing: root posts and their link rows
  ''' first, then edits to saved posts, new posts and read receipts. The caller must commit with
  ''' context.SaveChanges and then call ClearChanges, or the same rows are staged again on the next
  ''' save.
  ''' </summary>
  Public Overrides Sub SaveChanges(context As Entities)
    SaveNewRootPosts(context)
    If _changed.Count > 0 Then SaveChanged(context)
    If _added.Count > 0 Then SaveNew(context)
    If _newPostReceiver.Count > 0 Then SaveNewPostReceivers(context)
  End Sub


  ''' <summary>
  ''' Adds each non-empty pending set to its entity set. A root post and its link row carry the same
  ''' PostUID, so one context.SaveChanges commits them together.
  ''' </summary>
  Private Sub SaveNewRootPosts(context As Entities)
    If _newPosts.Count > 0 Then context.PostsSet.AddRange(_newPosts)
    If _newTimePosts.Count > 0 Then context.PostZeitenSet.AddRange(_newTimePosts)
    If _newPlanPosts.Count > 0 Then context.PostPläneSet.AddRange(_newPlanPosts)
    If _newMeetingPosts.Count > 0 Then context.PostTermineSet.AddRange(_newMeetingPosts)
  End Sub


  ''' <summary>
  ''' Returns the id of the root post for a link and creates one in memory when the database has
  ''' none. Example: for a Schedule link whose plan id already has a PostPläne row, that row's
  ''' PostUID comes back and nothing is queued. Otherwise a new Guid comes back and a Posts row plus
  ''' a PostPläne row are queued. The existing-root check reads the database, so GetPosts finds the
  ''' new root only after SaveChanges.
  ''' </summary>
  Public Function CreateRootPost(linkType As Models.Posts.PostLinkType, linkId As Guid, creatorId As Guid) As Guid Implements Models.Posts.IPostsRepository.CreateRootPost
    'create post
    Dim existingRoot As RootPost, postId As Guid

    Using context = _contextFactory()
      context.Database.Connection.Open()
      existingRoot = GetRootPost(context, linkType, linkId)
      If existingRoot IsNot Nothing Then Return existingRoot.RootId
    End Using

    postId = Guid.NewGuid()
    ' The root starts with no receiver (Nobody, Guid.Empty) and no RootUID. GetPosts selects posts
    ' by RootUID, so it returns the root's replies but not the root itself.
    Dim post = New DataModels.HumanResources.Posts With {
      .ErstellerUID = creatorId, .ErstelltZeitpunkt = Date.Now,
      .EmpfängerTyp = Models.Posts.PostReceiverType.Nobody,
      .EmpfängerUID = Guid.Empty, .PostUID = postId}

    Select Case linkType
      ' Both time link types share PostZeiten rows, so a creator link and a receiver link to the
      ' same time id resolve to one root.
      Case Models.Posts.PostLinkType.TimeReceiver, Models.Posts.PostLinkType.TimeCreator
        _newTimePosts.Add(New DataModels.HumanResources.PostZeiten With {.PostUID = postId, .ZeitUID = linkId, .ZuweisungUID = Guid.NewGuid()})
      Case Models.Posts.PostLinkType.Schedule
        _newPlanPosts.Add(New DataModels.HumanResources.PostPläne With {.PostUID = postId, .PlanUID = linkId, .ZuweisungUID = Guid.NewGuid()})
      ' A smart post has no link row. Its root is recognised by receiver type Employee,
      ' EmpfängerUID equal to linkId, and no RootUID or ParentUID, which is exactly the shape
      ' GetRootPost and GetRootPosts search for.
      Case Models.Posts.PostLinkType.SmartPost
        post.EmpfängerTyp = Models.Posts.PostReceiverType.Employee
        post.EmpfängerUID = linkId
        post.RootUID = Nothing
        post.ParentUID = Nothing
        post.SmartPostTyp = Models.Posts.SmartPostTyp.Unknown
      Case Models.Posts.PostLinkType.Meeting
        _newMeetingPosts.Add(New DataModels.HumanResources.PostTermine With {.PostUID = postId, .TerminUID = linkId, .ZuweisungUID = Guid.NewGuid()})
    End Select

    _newPosts.Add(post)
    Return postId
  End Function


  ''' <summary>
  ''' Turns each pending model post into a new Posts row. Receiver type is 1 when ReceiverId has a
  ''' value and 0 otherwise, and the stored receiver falls back to Guid.Empty. The creation time is
  ''' taken at save time, not from the model.
  ''' </summary>
  Private Sub SaveNew(context As Entities)
    context.PostsSet.AddRange(_added.Select(Function(post) New DataModels.HumanResources.Posts With {
                                            .EmpfängerTyp = If(post.ReceiverId.HasValue, 1, 0),
                                            .EmpfängerUID = If(post.ReceiverId, Guid.Empty),
                                            .ErstellerUID = post.CreatorId,
                                            .ErstelltZeitpunkt = Date.Now(),
                                            .ParentUID = post.ParentId,
                                            .PostUID = post.Id,
                                            .RootUID = post.RootId,
                                            .Text = post.Text,
                                            .Titel = post.Titel,
                                            .SmartPostTyp = Models.Posts.SmartPostTyp.Unknown}))
  End Sub


  ''' <summary>
  ''' Loads the saved rows for all changed ids in one query and copies only ParentUID, RootUID, Text
  ''' and Titel onto them. The context tracks those rows, so context.SaveChanges writes the updates.
  ''' A changed post with no saved row is skipped.
  ''' </summary>
  Private Sub SaveChanged(context As Entities)
    Dim changedIds = _changed.Select(Function(s) s.Id)
    Dim dbChanged = context.PostsSet.
                            Where(Function(s) changedIds.Contains(s.PostUID)).
                            ToDictionary(Function(k) k.PostUID, Function(v) v)
    Dim dbPost As DataModels.HumanResources.Posts = Nothing

    For Each post In _changed
      If Not dbChanged.TryGetValue(post.Id, dbPost) Then Continue For
      dbPost.ParentUID = post.ParentId
      dbPost.RootUID = post.RootId
      dbPost.Text = post.Text
      dbPost.Titel = post.Titel
    Next
  End Sub


  ''' <summary>
  ''' Gibt die Posts einer Zuweisung zurück
  ''' </summary>
  ''' <param name="linkType">Zuweisung der Posts</param>
  ''' <param name="linkId">Id der Zuweisung</param>
  ''' <returns>Liste der Posts der Zuweisung</returns>
  Public Function GetPosts(linkType As Models.Posts.PostLinkType, linkId As Guid) As IList(Of Models.Posts.Post) Implements Models.Posts.IPostsRepository.GetPosts
    Using context = _contextFactory()
      context.SetAsReadOnly()
      context.Database.Connection.Open()
      Dim root = GetRootPost(context, linkType, linkId)
      ' When the database holds no root for the link, the result is an empty array, even if posts
      ' are pending.
      If root Is Nothing Then Return New Models.Posts.Post() {}
      ' Pending posts override saved ones with the same id. Example: saved posts A and B under the
      ' root, with B edited in _changed and C in _added, give A, the edited B and C.
      Dim localPosts = _added.Union(_changed).Where(Function(s) s.RootId = root.RootId)
      Dim localIds = localPosts.Select(Function(s) s.Id)
      Dim posts = GetPosts(context, {root.RootId}).
                    Where(Function(s) Not localIds.Contains(s.Id)).
                    ToList.
                    Union(localPosts).
                    ToList
      ' Every post gets the requested link type, then its saved read receipts.
      FillLinkTypes(posts, linkType)
      FillReceivers(context, posts)
      Return posts
    End Using
  End Function


  ''' <summary>
  ''' Gives each post the link type of the first root whose id matches its RootId; every post here
  ''' comes from those roots, so a match exists. A time id can be requested both as TimeCreator and
  ''' as TimeReceiver; both roots then share one id and TimeCreator wins, because GetRootPosts adds
  ''' it first.
  ''' </summary>
  Private Sub FillLinkTypes(posts As IList(Of Models.Posts.Post), roots As IEnumerable(Of RootPost))
    If posts Is Nothing Then Return

    For Each post In posts
      post.LinkType = (From r In roots Where r.RootId = post.RootId).FirstOrDefault().LinkType
    Next
  End Sub


  Private Sub FillLinkTypes(posts As IList(Of Models.Posts.Post), linkType As Models.Posts.PostLinkType)
    If posts Is Nothing Then Return

    For Each post In posts
      post.LinkType = linkType
    Next
  End Sub


  ''' <summary>
  ''' Ermittelt ob der Post mit dem Link bereits besteht.
  ''' </summary>
  ''' <param name="context">Datenbank Kontext</param>
  ''' <param name="linkType">Zuweisungstyp</param>
  ''' <param name="linkId">Id der Zuweisung</param>
  ''' <returns>gefundener Root Post oder Nothing</returns>
  Private Function GetRootPost(context As Entities, linkType As Models.Posts.PostLinkType, linkId As Guid) As RootPost
    Dim rootId As Guid? = Nothing

    Select Case linkType
      Case Models.Posts.PostLinkType.TimeCreator, Models.Posts.PostLinkType.TimeReceiver
        rootId = context.PostZeitenSet.FirstOrDefault(Function(s) s.ZeitUID = linkId)?.PostUID
      Case Models.Posts.PostLinkType.Schedule
        rootId = context.PostPläneSet.FirstOrDefault(Function(s) s.PlanUID = linkId)?.PostUID
      Case Models.Posts.PostLinkType.SmartPost
        rootId = context.PostsSet.FirstOrDefault(Function(s) s.EmpfängerTyp = Models.Posts.PostReceiverType.Employee AndAlso s.EmpfängerUID = linkId AndAlso Not s.RootUID.HasValue AndAlso Not s.ParentUID.HasValue)?.PostUID
      Case Models.Posts.PostLinkType.Meeting
        rootId = context.PostTermineSet.FirstOrDefault(Function(s) s.TerminUID = linkId)?.PostUID
    End Select

    ' Nothing when no link row exists, or for smart posts no matching root row. With several
    ' matches, FirstOrDefault takes whichever row the database returns first.
    If Not rootId.HasValue Then Return Nothing

    Return New RootPost With {.RootId = CType(rootId, Guid), .LinkType = linkType}
  End Function


  ''' <summary>
  ''' Works like the single-link GetPosts but for many links at once. Each link type is resolved in
  ''' one query, all roots' posts are loaded together, and each post takes the link type of its
  ''' root. An empty or Nothing link list gives an empty array.
  ''' </summary>
  Public Function GetPosts(links As IEnumerable(Of KeyValuePair(Of Models.Posts.PostLinkType, Guid))) As IList(Of Models.Posts.Post) Implements Models.Posts.IPostsRepository.GetPosts
    Using context = _contextFactory()
      context.SetAsReadOnly()
      context.Database.Connection.Open()
      Dim rootPosts = GetRootPosts(context, links)
      If rootPosts.Count = 0 Then Return New Models.Posts.Post() {}
      Dim rootIds = (From post In rootPosts Select post.RootId)
      Dim localPosts = _added.Union(_changed).Where(Function(s) rootIds.Contains(s.RootId))
      Dim localIds = localPosts.Select(Function(s) s.Id)
      Dim posts = GetPosts(context, rootIds).
                    Where(Function(s) Not localIds.Contains(s.Id)).
                    ToList.
                    Union(localPosts).
                    ToList
      FillLinkTypes(posts, rootPosts)
      FillReceivers(context, posts)
      Return posts
    End Using
  End Function


  ''' <summary>
  ''' Runs one query for each link type that occurs in links and skips types with no entries.
  ''' Results are concatenated in the order TimeCreator, TimeReceiver, Schedule, SmartPost, Meeting.
  ''' An id with no link row produces no entry, and an id that several link rows point at produces
  ''' several entries.
  ''' </summary>
  Private Function GetRootPosts(context As Entities, links As IEnumerable(Of KeyValuePair(Of Models.Posts.PostLinkType, Guid))) As IEnumerable(Of RootPost)
    If links Is Nothing Then Return {}
    Dim linkList = New List(Of RootPost)

    'search for timeCreatorLinks
    If links.Where(Function(s) s.Key = Models.Posts.PostLinkType.TimeCreator).Count() > 0 Then
      Dim timeIds = links.
                          Where(Function(s) s.Key = Models.Posts.PostLinkType.TimeCreator).
                          Select(Function(s) s.Value).
                          ToList()
      Dim timeLinked = (From link In context.PostZeitenSet
                       Where timeIds.Contains(link.ZeitUID)
                       Select New RootPost With {
                           .LinkType = Models.Posts.PostLinkType.TimeCreator,
                           .RootId = link.PostUID
                       }).ToList
      linkList.AddRange(timeLinked)
    End If

    'search for timeReceiverLinks
    If links.Where(Function(s) s.Key = Models.Posts.PostLinkType.TimeReceiver).Count() > 0 Then
      Dim timeIds = links.
                          Where(Function(s) s.Key = Models.Posts.PostLinkType.TimeReceiver).
                          Select(Function(s) s.Value).
                          ToList()
      Dim timeLinked = (From link In context.PostZeitenSet
                        Where timeIds.Contains(link.ZeitUID)
                        Select New RootPost With {
                            .LinkType = Models.Posts.PostLinkType.TimeReceiver,
                            .RootId = link.PostUID
                        }).ToList
      linkList.AddRange(timeLinked)
    End If

    'search for planLinks
    If links.Where(Function(s) s.Key = Models.Posts.PostLinkType.Schedule).Count() > 0 Then
      Dim planIds = links.
                        Where(Function(s) s.Key = Models.Posts.PostLinkType.Schedule).
                        Select(Function(s) s.Value).
                        ToList()
      Dim planLinked = (From link In context.PostPläneSet
                       Where planIds.Contains(link.PlanUID)
                       Select New RootPost With {
                           .LinkType = Models.Posts.PostLinkType.Schedule,
                           .RootId = link.PostUID
                       }).ToList
      linkList.AddRange(planLinked)
    End If

    'search for smartPosts
    If links.Where(Function(s) s.Key = Models.Posts.PostLinkType.SmartPost).Count > 0 Then
      Dim smartPostIds = links.
                             Where(Function(s) s.Key = Models.Posts.PostLinkType.SmartPost).
                             Select(Function(s) s.Value).
                             ToList()
      Dim smartLinked = (From link In context.PostsSet
                         Where smartPostIds.Contains(link.EmpfängerUID) AndAlso
                           link.EmpfängerTyp = Models.Posts.PostReceiverType.Employee AndAlso
                           Not link.RootUID.HasValue AndAlso Not link.ParentUID.HasValue
                         Select New RootPost With {
                             .LinkType = Models.Posts.PostLinkType.SmartPost,
                             .RootId = link.PostUID
                         }).ToList
      linkList.AddRange(smartLinked)
    End If

    'search for meetingLinks
    If links.Where(Function(s) s.Key = Models.Posts.PostLinkType.Meeting).Count() > 0 Then
      Dim meetingIds = links.
                           Where(Function(s) s.Key = Models.Posts.PostLinkType.Meeting).
                           Select(Function(s) s.Value).
                           ToList()
      Dim meetingLinked = (From link In context.PostTermineSet
                          Where meetingIds.Contains(link.TerminUID)
                          Select New RootPost With {
                              .LinkType = Models.Posts.PostLinkType.Meeting,
                              .RootId = link.PostUID
                          }).ToList
      linkList.AddRange(meetingLinked)
    End If

    Return linkList
  End Function


  ''' <summary>
  ''' Builds finished model posts for all replies under the given roots. Creators are joined inside
  ''' the query, so a post whose ErstellerUID matches no employment with an ADR employee is left
  ''' out. Receivers are fetched in a second query and matched in memory. The result is an in-memory
  ''' sequence wrapped as IQueryable, so later filtering runs in memory.
  ''' </summary>
  Private Function GetPosts(context As Entities, rootIds As IEnumerable(Of Guid)) As IQueryable(Of Models.Posts.Post)
    ' rootIds.Count enumerates the sequence. Nothing or an empty sequence returns the shared empty
    ' queryable without touching the database.
    If rootIds Is Nothing OrElse rootIds.Count = 0 Then Return _emptyPostQueryable
    ' Not executed here: this query is composed into the two queries below and runs as part of
    ' each.
    Dim employments =
        From employment In context.ADR_BeschäftigungenSet
        Join employee In context.ADRSet On employee.MitarbeiterUID Equals employment.MitarbeiterUID
        Select New With {
            .BeschäftigungUID = employment.BeschäftigungUID,
            .MitarbeiterUID = employee.MitarbeiterUID,
            .Rufname = employee.Rufname,
            .Farbe = employment.Farbe,
            .Foto = If(employee.ADR_Fotos IsNot Nothing, employee.ADR_Fotos.FotoKlein, Nothing)}
    ' Loaded first and the receivers looked up afterwards: MySql.Data.Entity can't translate the
    ' receiver's lookup inside the query (an APPLY).
    Dim loaded = (From post In context.PostsSet
                  Join creator In employments On post.ErstellerUID Equals creator.BeschäftigungUID
                  Where post.RootUID IsNot Nothing AndAlso rootIds.Contains(post.RootUID.Value)
                  Select post, creator).ToList()
    ' Only posts addressed to an employee with a real receiver id need a name. Distinct keeps the
    ' second query's id list short when many posts share a receiver.
    Dim receiverIds = loaded.Where(Function(x) x.post.EmpfängerTyp = Models.Posts.PostReceiverType.Employee AndAlso x.post.EmpfängerUID <> Guid.Empty).
                             Select(Function(x) x.post.EmpfängerUID).Distinct().ToList()
    Dim receivers = employments.Where(Function(s) receiverIds.Contains(s.BeschäftigungUID)).ToList()
    ' Posts with no employee receiver, or whose receiver isn't found, get ReceiverName Nothing,
    ' while ReceiverId still holds the stored EmpfängerUID, including Guid.Empty. RootUID.Value
    ' can't fail, because the query above kept only posts that have a RootUID.
    Dim posts =
        From x In loaded
        Let post = x.post, creator = x.creator
        Let receiver = If(post.EmpfängerTyp = Models.Posts.PostReceiverType.Employee AndAlso post.EmpfängerUID <> Guid.Empty,
                          receivers.FirstOrDefault(Function(s) s.BeschäftigungUID = post.EmpfängerUID),
                          Nothing)
        Select New Models.Posts.Post With {
            .CreatedAt = post.ErstelltZeitpunkt,
            .CreatorId = post.ErstellerUID,
            .Id = post.PostUID,
            .ParentId = post.ParentUID,
            .ReceiverId = post.EmpfängerUID,
            .RootId = post.RootUID.Value,
            .Text = post.Text,
            .Titel = post.Titel,
            .CreatorColor = creator.Farbe,
            .CreatorIcon = creator.Foto,
            .CreatorName = creator.Rufname,
            .ReceiverName = If(receiver Is Nothing, Nothing, receiver.Rufname)}
    Return posts.AsQueryable()
  End Function


  ''' <summary>
  ''' Replaces each post's Receivers with its saved PostLesevermerke rows, named and coloured from
  ''' their employment. Three steps keep the database work to two queries: receipts for all post
  ''' ids, employments for the distinct receiver ids, then matching in memory through a dictionary.
  ''' A receipt whose employment isn't found keeps only its id, post id, employment id and time
  ''' stamp. Posts without receipts get an empty list.
  ''' </summary>
  Private Sub FillReceivers(context As Entities, posts As IEnumerable(Of Models.Posts.Post))
    If posts Is Nothing Then Return

    Dim postIds = (From post In posts Select post.Id)
    'narrow list for performance
    Dim postReceiver = (From rec In context.PostLesevermerkeSet
                        Where postIds.Contains(rec.PostUID)
                        Select New Models.Posts.ReceiverEmployment With {
                          .Id = rec.LesevermerkUID,
                          .PostId = rec.PostUID,
                          .EmploymentId = rec.EmpfängerUID,
                          .TimeStamp = rec.GelesenAm}).ToList
    Dim employmentIds = (From rec In postReceiver Select rec.EmploymentId).Distinct
    Dim employments = (From em In
                          (From employment In context.ADR_BeschäftigungenSet
                           Join employee In context.ADRSet
                           On employee.MitarbeiterUID Equals employment.MitarbeiterUID
                           Where employmentIds.Contains(employment.BeschäftigungUID))
                       Select New Models.Posts.ReceiverEmployment With {
                         .EmploymentColor = em.employment.Farbe,
                         .EmploymentId = em.employment.BeschäftigungUID,
                         .EmploymentName = em.employee.Rufname})
    Dim employmentDict = employments.ToDictionary(Function(k) k.EmploymentId, Function(v) v)
    Dim currEmployment As Models.Posts.ReceiverEmployment = Nothing

    For Each receiver In postReceiver
      If employmentDict.TryGetValue(receiver.EmploymentId, currEmployment) Then
        receiver.EmploymentName = currEmployment.EmploymentName
        receiver.EmploymentColor = currEmployment.EmploymentColor
      End If
    Next

    For Each post In posts
      post.Receivers = (From r In postReceiver Where r.PostId = post.Id).ToList()
    Next
  End Sub


  ''' <summary>
  ''' Looks up the employment's name and colour and builds a receipt with a fresh id and the current
  ''' time. It queues the receipt for SaveNewPostReceivers and appends it to post.Receivers right
  ''' away, so the caller sees it before saving. post.Receivers must already be a list.
  ''' </summary>
  Public Function AddPostReceiver(post As Models.Posts.Post, employmentId As Guid) As Models.Posts.ReceiverEmployment Implements Models.Posts.IPostsRepository.AddPostReceiver
    Dim newPostReceiver As Models.Posts.ReceiverEmployment

    Using context = _contextFactory()
      context.Database.Connection.Open()
      newPostReceiver = (From em In
                           (From employment In context.ADR_BeschäftigungenSet
                            Join employee In context.ADRSet On employee.MitarbeiterUID Equals employment.MitarbeiterUID
                            Where employmentId = employment.BeschäftigungUID)
                         Select New Models.Posts.ReceiverEmployment With {
                         .EmploymentColor = em.employment.Farbe,
                         .EmploymentId = em.employment.BeschäftigungUID,
                         .EmploymentName = em.employee.Rufname,
                         .Id = Guid.NewGuid(),
                         .PostId = post.Id,
                         .TimeStamp = Date.Now}).FirstOrDefault
      _newPostReceiver.Add(newPostReceiver)
      post.Receivers.Add(newPostReceiver)
    End Using

    Return newPostReceiver
  End Function


  ''' <summary>
  ''' Maps each queued receipt to a PostLesevermerke row, storing TimeStamp as GelesenAm. The
  ''' receipt's id is reused as LesevermerkUID, so the model and the saved row share an id.
  ''' </summary>
  Private Sub SaveNewPostReceivers(context As Entities)
    Dim newReceipts = (From receiver In _newPostReceiver Select
                         New DataModels.HumanResources.PostLesevermerke() With {
                           .EmpfängerUID = receiver.EmploymentId, .GelesenAm = receiver.TimeStamp,
                           .LesevermerkUID = receiver.Id, .PostUID = receiver.PostId})
    context.PostLesevermerkeSet.AddRange(newReceipts)
  End Sub
End Class
End Namespace
