Imports Models.Organization
Imports Models.Solrotro
Imports Models.Solrotro.Companyboard
Imports ViewModels.Feeds
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.Companyboard
Imports Xunit

Public Class CompanyboardTests

    <Fact>
    Public Async Function Companyboard_ListsEmploymentsByGroupAndNameAndFiltersByTheTeamsTicked() As Task
        Dim user = Guid.NewGuid()
        Dim team As New Team With {.TeamUID = Guid.NewGuid(), .Name = "Team"}
        ' Zoe and Bert share sort group 1 and Anna has group 2, so the order depends on both group
        ' and name.
        Dim zoe As New ListEmployment With {.EmploymentId = Guid.NewGuid(), .Name = "Zoe", .SortGroupSortId = 1}
        Dim anna As New ListEmployment With {.EmploymentId = Guid.NewGuid(), .Name = "Anna", .SortGroupSortId = 2}
        Dim bert As New ListEmployment With {.EmploymentId = Guid.NewGuid(), .Name = "Bert", .SortGroupSortId = 1}
        Dim filters As New List(Of CompanyBoardFilter)
        ' Records every filter passed to the repository and returns the employments unsorted;
        ' filters.Last() is the most recent query.
        Dim board = New InterfaceFake(Of ICompanyboardRepository)().Answer("GetEmploymentsList",
            Function(args)
                filters.Add(DirectCast(args(0), CompanyBoardFilter))
                Return {anna, zoe, bert}
            End Function).Instance
        Dim teams = New InterfaceFake(Of ITeamsRepository)().Answer("GetEmploymentTeams", Function(args) {team}).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_Companyboard", Function(args) board).Answer("get_Teams", Function(args) teams).Instance
        Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(args) CType(user, Guid?)).Instance
        Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(args) environment).Instance
        Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().
            Answer("GetCompanyboardDetailViewModel", Function(args) New CompanyboardDetailViewModel(board)).
            Answer("GetFeedsViewModel", Function(args) New FeedsViewModel(unitOfWork, Nothing, Nothing, user, 0)).Instance
        Dim viewModel As New CompanyboardViewModel(unitOfWork, factory, services)

        Await viewModel.InitializeAsync()
        ' Ordered by SortGroupSortId, then by name: Bert (1), Zoe (1), Anna (2).
        Assert.Equal({bert, zoe, anna}, viewModel.Employments)
        ' No team is ticked at first, so the filter's Teams is Nothing rather than empty.
        Assert.Null(filters.Last().Teams)

        ' Ticking the team triggers a reload that the test cannot await, hence the fixed delay.
        viewModel.Teams.First().IsSelected = True
        Await Task.Delay(200)
        ' The reload's filter now carries exactly the ticked team's id.
        Assert.Equal({team.TeamUID}, filters.Last().Teams)
    End Function

End Class
