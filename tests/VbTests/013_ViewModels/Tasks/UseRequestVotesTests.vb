Imports HumanResourcesEnums
Imports Models.UseRequests
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports ViewModels.UseRequests
Imports Xunit

Public Class UseRequestVotesTests

    <Fact>
    Public Async Function UseRequestVotes_AreSavedOnlyForAnAskedRequestAndAKnownVote() As Task
        Dim user = Guid.NewGuid()
        Dim asked As New EmploymentUseRequest With {.UseAcquisitionState = EinsatzübernahmeStatus.Anfrage}
        ' The raw value 1 gives a state that the test treats as no longer asked.
        Dim decided As New EmploymentUseRequest With {.UseAcquisitionState = CType(1, EinsatzübernahmeStatus)}
        ' Records each request and vote pair that the view model hands to
        ' SetEmploymentUseRequestVote.
        Dim votes As New List(Of Tuple(Of EmploymentUseRequest, EmploymentUseRequestVote))
        ' Both answers belong to one fake, so the view model and the conversation view model work
        ' on the same repository.
        Dim repository = New InterfaceFake(Of IUseRequestsRepository)().
            Answer("GetEmploymentUseRequests", Function(args) If(DirectCast(args(0), Guid) = user, {asked, decided}, New EmploymentUseRequest() {})).
            Answer("SetEmploymentUseRequestVote",
                   Function(args) As Object
                       votes.Add(Tuple.Create(DirectCast(args(0), EmploymentUseRequest), CType(args(1), EmploymentUseRequestVote)))
                       Return Nothing
                   End Function).Instance
        ' Builds a real conversation view model on the same fake and passes on the callback that
        ' the factory call receives as its first argument.
        Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().Answer("GetUseRequestPostsConversationViewModel",
            Function(args) New UseRequestPostsConversationViewModel(repository, DirectCast(args(0), Action(Of Integer, UseRequestPost)))).Instance
        Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(args) CType(user, Guid?)).Instance
        Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(args) environment).Instance
        Dim viewModel As New EmploymentUseRequestsViewModel(repository, factory, services)

        Await viewModel.LoadEmploymentUseRequests()
        ' Selects the asked request, which comes first in the order the fake returned them.
        viewModel.SelectedUseRequest = viewModel.UseRequests(0)
        viewModel.SetVoteForSelectedUseRequest(EmploymentUseRequestVote.NotOk, Nothing)
        ' A bare number is passed as the vote, and the final assertion expects it to leave no
        ' entry.
        viewModel.SetVoteForSelectedUseRequest(25, Nothing)
        viewModel.SelectedUseRequest = viewModel.UseRequests(1)
        ' A vote on the second request must not be stored, because that request is not in the
        ' asked state.
        viewModel.SetVoteForSelectedUseRequest(EmploymentUseRequestVote.Ok, Nothing)

        ' Tuple equality compares both items, so this holds only if the single recorded call is
        ' the asked request with NotOk.
        Assert.Equal({Tuple.Create(asked, EmploymentUseRequestVote.NotOk)}, votes)
        ' With the second request selected, voting is reported as unavailable.
        Assert.False(viewModel.CanSetVote)
    End Function

End Class
