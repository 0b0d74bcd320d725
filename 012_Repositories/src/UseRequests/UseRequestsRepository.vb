Imports System.Data.Entity
Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.UseRequests

Namespace UseRequests
    ''' <summary>
    ''' Use requests over 009's tables: a request is a post of type EinsatzAngebotAnfrage to the
    ''' employment, linked to its plan by PostPläne, with an Einsatzübernahmen row of the plan and
    ''' employment. The row's Status is Anfrage while the request is open and then holds the
    ''' UseRequestState of the last vote. Read marks are PostLesevermerke of the request post; the
    ''' conversation is the request post and the posts whose parent it is. Writes wait for
    ''' SaveChanges.
    ''' </summary>
    Public Class UseRequestsRepository
        Implements IUseRequestsRepository

        ''' <summary>
        ''' Called once for each read and once for each SaveChanges, so every call works on its own
        ''' new Entities context. The constructor rejects Nothing, so no method has to check it.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Queue of staged writes. Send, Delete, read marks, votes and conversation posts each
        ''' append actions here. Nothing reaches the database until SaveChanges replays them in the
        ''' order they were added, and ClearChanges drops them unsaved.
        ''' </summary>
        Private ReadOnly _pending As New List(Of Action(Of Entities))

        ''' <summary>The post type stored for each kind of conversation post.</summary>
        Private Shared ReadOnly PostTypes As New Dictionary(Of EinsatzAngebotPostTypen, PostTypen) From {
            {EinsatzAngebotPostTypen.Request, PostTypen.EinsatzAngebotAnfrage},
            {EinsatzAngebotPostTypen.Info, PostTypen.EinsatzAngebotKonversation},
            {EinsatzAngebotPostTypen.Ok, PostTypen.EinsatzAngebotAnwort},
            {EinsatzAngebotPostTypen.Zusage, PostTypen.EinsatzAngebotZusage},
            {EinsatzAngebotPostTypen.Angenommen, PostTypen.EinsatzAngebotInPrüfung},
            {EinsatzAngebotPostTypen.Abgelehnt, PostTypen.EinsatzAngebotAbsage}}

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Wraps the single request in a one-element array so it is staged the same way as a batch.
        ''' </summary>
        Public Sub SendUseRequest(request As SendUseRequestData) Implements IUseRequestsRepository.SendUseRequest
            SendUseRequest({request})
        End Sub

        Public Sub SendUseRequest(requests As IEnumerable(Of SendUseRequestData)) Implements IUseRequestsRepository.SendUseRequest
            ' ToList reads the input once, now, so later changes to a lazy or mutable sequence do
            ' not alter what was staged. Each request becomes its own pending action.
            For Each request In requests.ToList()
                ' When replayed, the action adds three rows that belong together: the request
                ' post, its link to the plan and the acquisition row in Anfrage state.
                _pending.Add(Sub(context)
                                 ' The post id is created when the action runs, and the plan link
                                 ' below reuses post.PostUID, so link and post always refer to
                                 ' each other.
                                 Dim post As New Lorvator.DataModels.HumanResources.Posts With {.PostUID = Guid.NewGuid(), .EmpfängerUID = request.EmploymentId, .ErstellerUID = request.CreatorId,
                                     .EmpfängerTyp = PostEmpfängerTyp.Beschäftigung, .Titel = request.Titel, .Text = request.Text,
                                     .SmartPostTyp = PostTypen.EinsatzAngebotAnfrage, .ErstelltZeitpunkt = request.SendAt}
                                 context.PostsSet.Add(post)
                                 context.PostPläneSet.Add(New PostPläne With {.ZuweisungUID = Guid.NewGuid(), .PostUID = post.PostUID, .PlanUID = request.PlanId})
                                 ' EinsatzUID holds the plan id. The pair (EinsatzUID,
                                 ' BeschäftigungUID) is the key that SetState and DeleteUseRequest
                                 ' later match on.
                                 context.EinsatzübernahmenSet.Add(New Einsatzübernahmen With {.EinsatzübernahmeUID = Guid.NewGuid(), .EinsatzUID = request.PlanId,
                                     .BeschäftigungUID = request.EmploymentId, .AbgabeZeitpunkt = request.SendAt, .ErstelltProgId = request.CreationProgId,
                                     .Status = EinsatzübernahmeStatus.Anfrage})
                             End Sub)
            Next
        End Sub

        ''' <summary>
        ''' The plan goes in Key and the employment in Value, the layout the batch overload reads.
        ''' </summary>
        Public Sub DeleteUseRequest(planId As Guid, employmentId As Guid) Implements IUseRequestsRepository.DeleteUseRequest
            DeleteUseRequest({New KeyValuePair(Of Guid, Guid)(planId, employmentId)})
        End Sub

        ''' <summary>Each pair is a plan id with an employment id.</summary>
        Public Sub DeleteUseRequest(requests As IEnumerable(Of KeyValuePair(Of Guid, Guid))) Implements IUseRequestsRepository.DeleteUseRequest
            ' A snapshot of the input is taken now, and each pair becomes its own pending action.
            For Each request In requests.ToList()
                _pending.Add(Sub(context)
                                 ' For example, the pair (P, E) removes every
                                 ' EinsatzAngebotAnfrage post sent to E and linked to plan P,
                                 ' along with what hangs off those posts.
                                 Dim planId = request.Key, employmentId = request.Value
                                 ' The enum is converted once, outside the query, so the
                                 ' comparison below is made against a plain Integer.
                                 Dim requestType = CInt(PostTypen.EinsatzAngebotAnfrage)
                                 ' This query runs when the action is replayed, so it reads the
                                 ' stored posts at save time. ToList is needed because the ids
                                 ' feed three Contains filters below.
                                 Dim postIds = (From post In context.PostsSet
                                                Join link In context.PostPläneSet On post.PostUID Equals link.PostUID
                                                Where link.PlanUID = planId AndAlso post.EmpfängerUID = employmentId AndAlso post.SmartPostTyp = requestType
                                                Select post.PostUID).ToList()
                                 ' Read marks and plan links of those posts are removed with the
                                 ' posts, so no row is left pointing at a deleted request post.
                                 Remove(context.PostLesevermerkeSet, Function(x) postIds.Contains(x.PostUID))
                                 Remove(context.PostPläneSet, Function(x) postIds.Contains(x.PostUID))
                                 ' Matches the request posts and the posts whose parent is one of
                                 ' them. These are the conversation posts that
                                 ' AddConversationUseRequestPost creates with the request post as
                                 ' parent.
                                 Remove(context.PostsSet, Function(x) postIds.Contains(x.PostUID) OrElse (x.ParentUID.HasValue AndAlso postIds.Contains(x.ParentUID.Value)))
                                 ' The acquisition is matched by plan and employment alone,
                                 ' whatever its Status. Through Remove, this also catches
                                 ' acquisitions added earlier in the same context.
                                 Remove(context.EinsatzübernahmenSet, Function(x) x.EinsatzUID = planId AndAlso x.BeschäftigungUID = employmentId)
                             End Sub)
            Next
        End Sub

        ''' <summary>
        ''' Passes a filter that accepts every plan, so all of the employment's requests are
        ''' returned.
        ''' </summary>
        Public Function GetEmploymentUseRequests(employmentId As Guid) As IEnumerable(Of EmploymentUseRequest) Implements IUseRequestsRepository.GetEmploymentUseRequests
            Return GetEmploymentUseRequests(employmentId, Function(plan) True)
        End Function

        ''' <summary>The requests for plans booked on a day from intervalStart to intervalEnd.</summary>
        Public Function GetEmploymentUseRequests(employmentId As Guid, intervalStart As Date, intervalEnd As Date) As IEnumerable(Of EmploymentUseRequest) Implements IUseRequestsRepository.GetEmploymentUseRequests
            ' Both bounds are inclusive: a plan whose Buchungsdatum equals intervalStart or
            ' intervalEnd is included.
            Return GetEmploymentUseRequests(employmentId, Function(plan) plan.Buchungsdatum >= intervalStart AndAlso plan.Buchungsdatum <= intervalEnd)
        End Function

        ''' <summary>
        ''' The filter is an Expression so Entity Framework translates it into the SQL on PläneSet
        ''' instead of filtering in memory.
        ''' </summary>
        Private Function GetEmploymentUseRequests(employmentId As Guid, plans As Expression(Of Func(Of Pläne, Boolean))) As List(Of EmploymentUseRequest)
            Dim requestType = CInt(PostTypen.EinsatzAngebotAnfrage)
            ' Reads use their own context, so actions still queued in _pending are not visible
            ' here.
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Post, plan link, plan and acquisition are inner joins. Workplace, business,
                ' department and activity are left joins, so a plan without a workplace still
                ' gives a row with those names as Nothing. The Where also ties the acquisition to
                ' the same employment, so acquisitions of other employments on the plan add no
                ' rows.
                Dim rows = (From post In context.PostsSet
                            Join link In context.PostPläneSet On post.PostUID Equals link.PostUID
                            Join plan In context.PläneSet.Where(plans) On link.PlanUID Equals plan.PlanUID
                            Join acquisition In context.EinsatzübernahmenSet On plan.PlanUID Equals acquisition.EinsatzUID
                            Group Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID Into workplaces = Group
                            From workplace In workplaces.DefaultIfEmpty()
                            Group Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID Into businesses = Group
                            From business In businesses.DefaultIfEmpty()
                            Group Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID Into departments = Group
                            From department In departments.DefaultIfEmpty()
                            Group Join activity In context.FST_TätigkeitenSet On plan.TätigkeitUID Equals activity.TätigkeitUID Into activities = Group
                            From activity In activities.DefaultIfEmpty()
                            Where post.SmartPostTyp = requestType AndAlso post.EmpfängerUID = employmentId AndAlso acquisition.BeschäftigungUID = employmentId
                            Select post.PostUID, post.RootUID, post.ErstellerUID, post.Titel, post.Text, post.ErstelltZeitpunkt,
                                   plan.PlanUID, plan.Buchungsdatum, plan.Von, plan.Bis, plan.ArbeitsplatzUID, plan.TätigkeitUID,
                                   BusinessId = CType(workplace.BetriebUID, Guid?), BusinessName = business.Bezeichnung, BusinessShortName = business.Kürzel, BusinessColor = CType(business.Farbe, Integer?),
                                   DepartmentId = CType(workplace.AbteilungUID, Guid?), DepartmentName = department.Bezeichnung, DepartmentShortName = department.Kürzel, DepartmentColor = CType(department.Farbe, Integer?),
                                   WorkplaceName = workplace.Bezeichnung, WorkplaceShortName = workplace.Kürzel,
                                   ActivityName = activity.Bezeichnung, ActivityShortName = activity.Kürzel,
                                   acquisition.EinsatzübernahmeUID, acquisition.Status).ToList()

                ' The nullable casts in the query let missing left-joined values arrive as
                ' Nothing. GetValueOrDefault turns them into Guid.Empty and colour 0.
                ' RequestPostRootId falls back to the post's own id because SendUseRequest stores
                ' request posts without RootUID. Sorting is done in memory, by day and then by
                ' start time.
                Return rows.Select(Function(r) New EmploymentUseRequest With {
                    .EmploymentId = employmentId, .CreatorId = r.ErstellerUID,
                    .PlanId = r.PlanUID, .PlanDay = r.Buchungsdatum.Date, .PlanFrom = r.Von, .PlanUntil = r.Bis,
                    .PlanBusinessId = r.BusinessId.GetValueOrDefault(), .PlanBusinessName = r.BusinessName, .PlanBusinessShortName = r.BusinessShortName, .PlanBusinessColor = r.BusinessColor.GetValueOrDefault(),
                    .PlanDepartmentId = r.DepartmentId.GetValueOrDefault(), .PlanDepartmentName = r.DepartmentName, .PlanDepartmentShortName = r.DepartmentShortName, .PlanDepartmentColor = r.DepartmentColor.GetValueOrDefault(),
                    .PlanWorkplaceId = r.ArbeitsplatzUID, .PlanWorkplaceName = r.WorkplaceName, .PlanWorkplaceShortName = r.WorkplaceShortName,
                    .PlanActivityId = r.TätigkeitUID, .PlanActivityName = r.ActivityName, .PlanActivityShortName = r.ActivityShortName,
                    .RequestPostId = r.PostUID, .RequestPostRootId = If(r.RootUID, r.PostUID), .RequestPostTitel = r.Titel, .RequestPostText = r.Text,
                    .UseAcquisitionId = r.EinsatzübernahmeUID, .UseAcquisitionState = CType(r.Status, EinsatzübernahmeStatus), .OfferedAt = r.ErstelltZeitpunkt}).
                    OrderBy(Function(x) x.PlanDay).ThenBy(Function(x) x.PlanFrom).ToList()
            End Using
        End Function

        ''' <summary>
        ''' The mark and its id are built now from the request's post and employment; only the
        ''' insert is deferred.
        ''' </summary>
        Public Sub AddEmploymentUseRequestReadMark(request As EmploymentUseRequest, ReadAt As Date) Implements IUseRequestsRepository.AddEmploymentUseRequestReadMark
            Dim mark As New PostLesevermerke With {.LesevermerkUID = Guid.NewGuid(), .PostUID = request.RequestPostId, .EmpfängerUID = request.EmploymentId, .GelesenAm = ReadAt}
            _pending.Add(Sub(context) context.PostLesevermerkeSet.Add(mark))
        End Sub

        ''' <summary>The request's acquisition takes the state of the vote, so the request is no longer open.</summary>
        Public Sub SetEmploymentUseRequestVote(request As EmploymentUseRequest, vote As EmploymentUseRequestVote, Optional post As UseRequestPost = Nothing) Implements IUseRequestsRepository.SetEmploymentUseRequestVote
            ' The vote is mapped by name: a vote X becomes UseRequestState.EmploymentX. Every
            ' EmploymentUseRequestVote member therefore needs a matching Employment-prefixed
            ' member, or Enum.Parse throws ArgumentException here, before anything is staged.
            Dim state = CType([Enum].Parse(GetType(UseRequestState), "Employment" & vote.ToString()), UseRequestState)
            ' The database update is only staged, while the in-memory request is updated on the
            ' next line, so the caller sees the new state before saving.
            SetState(request.PlanId, request.EmploymentId, state)
            ' Converts through the underlying integer, which relies on UseRequestState and
            ' EinsatzübernahmeStatus sharing values. GetUseRequestStates relies on the same thing
            ' when it reads Status back.
            request.UseAcquisitionState = CType(state, EinsatzübernahmeStatus)
            ' The optional post joins the conversation of this request's post.
            If post IsNot Nothing Then AddConversationUseRequestPost(request.RequestPostId, post)
        End Sub

        Public Sub SetLeaderUseRequestVote(request As RequestState, vote As LeaderUseRequestVote, Optional post As UseRequestPost = Nothing) Implements IUseRequestsRepository.SetLeaderUseRequestVote
            ' Same name mapping as for employment votes, with the Leader prefix.
            Dim state = CType([Enum].Parse(GetType(UseRequestState), "Leader" & vote.ToString()), UseRequestState)
            SetState(request.PlanId, request.EmploymentId, state)
            request.State = state
            ' The post is attached to the request post given by request.PostId.
            If post IsNot Nothing Then AddConversationUseRequestPost(request.PostId, post)
        End Sub

        Private Sub SetState(planId As Guid, employmentId As Guid, state As UseRequestState)
            _pending.Add(Sub(context)
                             ' Load brings the stored matching acquisitions into the context. The
                             ' Local query then also reaches rows added earlier in this context,
                             ' for example by a SendUseRequest staged before the vote.
                             context.EinsatzübernahmenSet.Where(Function(x) x.EinsatzUID = planId AndAlso x.BeschäftigungUID = employmentId).Load()
                             ' Every matching row takes the state. If none exists, nothing changes
                             ' and no error is raised.
                             For Each acquisition In context.EinsatzübernahmenSet.Local.Where(Function(x) x.EinsatzUID = planId AndAlso x.BeschäftigungUID = employmentId)
                                 acquisition.Status = state
                             Next
                         End Sub)
        End Sub

        Public Sub AddConversationUseRequestPost(requestPostId As Guid, post As UseRequestPost) Implements IUseRequestsRepository.AddConversationUseRequestPost
            ' The caller's post id is kept, so it is known before saving. The request post is both
            ' parent and root, which is how GetRequestConversation and DeleteUseRequest find this
            ' post. PostTypes(post.Kind) throws KeyNotFoundException for a kind not in the map,
            ' and it does so here rather than at save time.
            Dim row As New Lorvator.DataModels.HumanResources.Posts With {.PostUID = post.Id, .ParentUID = requestPostId, .RootUID = requestPostId, .EmpfängerUID = post.ReceiverId, .ErstellerUID = post.CreatorId,
                .EmpfängerTyp = PostEmpfängerTyp.Beschäftigung, .Titel = post.Titel, .Text = post.Text, .SmartPostTyp = PostTypes(post.Kind), .ErstelltZeitpunkt = post.CreatedAt}
            _pending.Add(Sub(context) context.PostsSet.Add(row))
        End Sub

        Public Function GetRequestConversation(requestPostId As Guid) As IEnumerable(Of UseRequestPost) Implements IUseRequestsRepository.GetRequestConversation
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' ToList ends the database query before mapping, because the dictionary lookup
                ' cannot be translated to SQL. Kind is found by reverse lookup, and First throws
                ' InvalidOperationException for a post type missing from PostTypes. Posts come
                ' back in the order the database returns them.
                Return context.PostsSet.Where(Function(x) x.PostUID = requestPostId OrElse (x.ParentUID.HasValue AndAlso x.ParentUID.Value = requestPostId)).ToList().
                    Select(Function(x) New UseRequestPost With {.Id = x.PostUID, .CreatorId = x.ErstellerUID, .CreatedAt = x.ErstelltZeitpunkt, .ReceiverId = x.EmpfängerUID,
                        .Titel = x.Titel, .Text = x.Text, .Kind = PostTypes.First(Function(t) t.Value = x.SmartPostTyp).Key}).ToList()
            End Using
        End Function

        ''' <summary>
        ''' The requests of the plan to the given employments. An open request is Send, or
        ''' ReceivedByEmployment once it has a read mark; otherwise its acquisition holds the state.
        ''' </summary>
        Public Function GetUseRequestStates(planId As Guid, employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of RequestState) Implements IUseRequestsRepository.GetUseRequestStates
            ' Materialised once because the ids feed two Contains filters.
            Dim ids = employmentIds.ToList()
            Dim requestType = CInt(PostTypen.EinsatzAngebotAnfrage)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Keeps only request posts linked to this plan and sent to one of the given
                ' employments.
                Dim posts = (From post In context.PostsSet
                             Join link In context.PostPläneSet On post.PostUID Equals link.PostUID
                             Where link.PlanUID = planId AndAlso post.SmartPostTyp = requestType AndAlso ids.Contains(post.EmpfängerUID)
                             Select post.PostUID, post.RootUID, post.EmpfängerUID).ToList()
                Dim postIds = posts.Select(Function(x) x.PostUID).ToList()
                ' Any read mark on the post counts, whoever its receiver is.
                Dim read = context.PostLesevermerkeSet.Where(Function(x) postIds.Contains(x.PostUID)).Select(Function(x) x.PostUID).ToList()
                Dim acquisitions = context.EinsatzübernahmenSet.Where(Function(x) x.EinsatzUID = planId AndAlso ids.Contains(x.BeschäftigungUID)).ToList()

                Return posts.Select(Function(post)
                                        ' If an employment has several acquisitions for the plan,
                                        ' the first one returned is used.
                                        Dim acquisition = acquisitions.FirstOrDefault(Function(x) x.BeschäftigungUID = post.EmpfängerUID)
                                        ' Example: a read post whose acquisition is still Anfrage
                                        ' gives ReceivedByEmployment. After a vote, the vote's
                                        ' state wins whether the post was read or not. With no
                                        ' acquisition, only the read mark decides.
                                        Dim state = If(read.Contains(post.PostUID), UseRequestState.ReceivedByEmployment, UseRequestState.Send)
                                        If acquisition IsNot Nothing AndAlso acquisition.Status <> EinsatzübernahmeStatus.Anfrage Then state = CType(acquisition.Status, UseRequestState)
                                        ' UseAcquisitionId is Nothing when the employment has no
                                        ' acquisition for the plan.
                                        Return New RequestState With {.PostId = post.PostUID, .PostRootId = post.RootUID, .PlanId = planId, .EmploymentId = post.EmpfängerUID,
                                            .UseAcquisitionId = acquisition?.EinsatzübernahmeUID, .State = state}
                                    End Function).ToList()
            End Using
        End Function

        Public Sub ClearChanges() Implements IUseRequestsRepository.ClearChanges
            _pending.Clear()
        End Sub

        Public Sub SaveChanges() Implements IUseRequestsRepository.SaveChanges
            ' With nothing staged, no context is opened.
            If _pending.Count = 0 Then Return
            Using context = _contextFactory.Invoke()
                ' All actions run on one context and are written by one SaveChanges call. The
                ' queue is cleared only if that call succeeds; if it throws, the actions stay
                ' queued and a retry replays them, creating new ids for sent requests.
                SaveChanges(context)
                context.SaveChanges()
            End Using
            ClearChanges()
        End Sub

        ''' <summary>Stages the pending writes, in the order they were made, into the caller's context.</summary>
        Public Sub SaveChanges(context As Entities)
            ' This overload does not clear the queue. A caller that saves its own context should
            ' then call ClearChanges, or the next SaveChanges replays the same actions.
            For Each stage In _pending
                stage(context)
            Next
        End Sub

        ''' <summary>Removes the stored rows that match and those added in this context.</summary>
        Private Shared Sub Remove(Of T As Class)(rows As DbSet(Of T), match As Expression(Of Func(Of T, Boolean)))
            ' Load pulls the matching stored rows into Local.
            rows.Where(match).Load()
            ' The compiled condition is applied in memory over Local, which also holds rows added
            ' but not yet saved. ToList copies the matches before RemoveRange changes Local.
            rows.RemoveRange(rows.Local.Where(match.Compile()).ToList())
        End Sub
    End Class
End Namespace
