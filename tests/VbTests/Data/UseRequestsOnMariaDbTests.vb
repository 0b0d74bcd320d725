Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.UseRequests
Imports Repositories.Solrotro
Imports ViewModels.Solrotro
Imports ViewModels.UseRequests
Imports Xunit

Namespace DataTests
    ''' <summary>Use requests through SolrotroUnitOfWork and the employment's use requests view on MariaDB.</summary>
    Public Class UseRequestsOnMariaDbTests
        <Fact>
        Public Async Function UseRequestIsSentListedReadVotedOnAndDeleted() As Task
            ' services.Employment receives the request, and the view model later loads that
            ' employment's requests; leader appears only as the request's creator and as the
            ' receiver of the reply post.
            Dim services As New SignedIn()
            Dim leader = Guid.NewGuid()
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Hof", .Kürzel = "HO"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            ' The workplace links the business and the department, and the plan points at the
            ' workplace. All four rows are stored before sending because the listed request shows
            ' their names.
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Herd", .Kürzel = "HE", .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID}
            Dim plan As New Pläne With {.PlanUID = Guid.NewGuid(), .ArbeitsplatzUID = workplace.ArbeitsplatzUID, .Buchungsdatum = #2031-03-04#, .Von = #2031-03-04 08:00#, .Bis = #2031-03-04 14:00#}
            Store(business, department, workplace, plan)
            Try
                ' The whole test uses one unit of work, so every read, mark and vote goes through
                ' the same UseRequests repository that sent the request.
                Dim work As New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
                work.UseRequests.SendUseRequest(New SendUseRequestData With {.PlanId = plan.PlanUID, .EmploymentId = services.Employment, .CreatorId = leader, .Titel = "Aushilfe", .Text = "Kannst du?", .SendAt = #2031-03-01 09:00#})
                work.SaveChanges()

                ' The fake factory answers GetUseRequestPostsConversationViewModel with a real
                ' conversation view model over work.UseRequests, and passes on the callback it
                ' receives as the first argument.
                Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().Answer("GetUseRequestPostsConversationViewModel",
                    Function(args) New UseRequestPostsConversationViewModel(work.UseRequests, DirectCast(args(0), Action(Of Integer, UseRequestPost)))).Instance
                Dim viewModel As New EmploymentUseRequestsViewModel(work.UseRequests, factory, services)
                Await viewModel.LoadEmploymentUseRequests()
                Dim request = viewModel.UseRequests.Single()
                ' The listed request carries the names of the business, department and workplace,
                ' plus the title of the request post.
                Assert.Equal({"Hof", "Küche", "Herd", "Aushilfe"}, {request.PlanBusinessName, request.PlanDepartmentName, request.PlanWorkplaceName, request.RequestPostTitel})
                Assert.Equal(CType(#2031-03-04 08:00#, Date?), request.PlanFrom)
                ' A range from 5 to 10 March 2031 excludes the plan dated 4 March, so the date
                ' filter drops the request.
                Assert.Empty(work.UseRequests.GetEmploymentUseRequests(services.Employment, #2031-03-05#, #2031-03-10#))
                ' Right after sending, the state is Send. The read mark added next moves it to
                ' ReceivedByEmployment once it is saved.
                Assert.Equal(UseRequestState.Send, work.UseRequests.GetUseRequestStates(plan.PlanUID, {services.Employment}).Single().State)

                work.UseRequests.AddEmploymentUseRequestReadMark(request, Date.Now)
                work.SaveChanges()
                Assert.Equal(UseRequestState.ReceivedByEmployment, work.UseRequests.GetUseRequestStates(plan.PlanUID, {services.Employment}).Single().State)

                viewModel.SelectedUseRequest = request
                ' Voting Maybe with an Ok post as the reply turns off CanSetVote for the selected
                ' request. The vote is then saved through work.SaveChanges and read back as
                ' EmploymentMaybe.
                viewModel.SetVoteForSelectedUseRequest(EmploymentUseRequestVote.Maybe, New UseRequestPost With {.Id = Guid.NewGuid(), .CreatorId = services.Employment, .ReceiverId = leader,
                    .Text = "Ab 9 Uhr", .Kind = EinsatzAngebotPostTypen.Ok, .CreatedAt = #2031-03-02 10:00#})
                Assert.False(viewModel.CanSetVote)
                work.SaveChanges()
                Dim state = work.UseRequests.GetUseRequestStates(plan.PlanUID, {services.Employment}).Single()
                Assert.Equal(UseRequestState.EmploymentMaybe, state.State)
                Assert.Equal(request.UseAcquisitionId, state.UseAcquisitionId)
                ' The conversation holds the original Request post and the Ok reply, and ordered
                ' by CreatedAt the request comes first.
                Assert.Equal(New EinsatzAngebotPostTypen() {EinsatzAngebotPostTypen.Request, EinsatzAngebotPostTypen.Ok},
                             work.UseRequests.GetRequestConversation(request.RequestPostId).OrderBy(Function(p) p.CreatedAt).Select(Function(p) p.Kind).ToArray())

                ' The leader's vote is set on the state object just read back, which carries the
                ' UseAcquisitionId checked above; saving it yields LeaderCommit.
                work.UseRequests.SetLeaderUseRequestVote(state, LeaderUseRequestVote.Commit)
                work.SaveChanges()
                Assert.Equal(UseRequestState.LeaderCommit, work.UseRequests.GetUseRequestStates(plan.PlanUID, {services.Employment}).Single().State)

                ' Deleting by plan and employment leaves the employment with no use requests on
                ' any date and empties the request's conversation.
                work.UseRequests.DeleteUseRequest(plan.PlanUID, services.Employment)
                work.SaveChanges()
                Assert.Empty(work.UseRequests.GetEmploymentUseRequests(services.Employment))
                Assert.Empty(work.UseRequests.GetRequestConversation(request.RequestPostId))
            Finally
                ' The rows are removed from child to parent: plan, workplace, department, then
                ' business.
                RemoveRows(Function(c) c.PläneSet, Function(x) x.PlanUID = plan.PlanUID)
                RemoveRows(Function(c) c.FST_ArbeitsplätzeSet, Function(x) x.ArbeitsplatzUID = workplace.ArbeitsplatzUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Function
    End Class
End Namespace
