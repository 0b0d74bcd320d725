Imports Models.Organization
Imports Models.Solrotro
Imports ViewModels.Organization.Teams
Imports Xunit

Public Class EditTeamTests

    <Fact>
    Public Sub EditTeam_ListsTheSelectedTeamsMembersAndAddsANewMemberToTheRepositoryAndTheList()
        Dim team As New Team With {.TeamUID = Guid.NewGuid()}
        Dim stored As New List(Of TeamMember) From {New TeamMember With {.TeamId = team.TeamUID, .SortId = 2, .EmploymentName = "Ben"},
                                                    New TeamMember With {.TeamId = team.TeamUID, .SortId = 1, .EmploymentName = "Anna"}}
        Dim added As New List(Of TeamMember)
        Dim members = New InterfaceFake(Of ITeamMemberRepository)().
            Answer("GetTeamMembers", Function(a) stored.Where(Function(m) m.TeamId = DirectCast(a(0), Guid)).ToList()).
            Answer("Add", Function(a)
                              added.Add(DirectCast(a(0), TeamMember))
                              Return Nothing
                          End Function)
        Dim repository = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_TeamMembers", Function(a) members.Instance)
        Dim saves = 0
        Dim listener = New InterfaceFake(Of ViewModels.IAutoSaveListener)().Answer("SaveChanges", Function(a)
                                                                                                     saves += 1
                                                                                                     Return Nothing
                                                                                                 End Function)
        Dim viewModel As New EditTeamViewModel(repository.Instance)
        viewModel.AddListener(listener.Instance)

        viewModel.HandleSelectedTeamChanged(team)
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Items.Count = 2 AndAlso viewModel.BusyOperations = 0, 5000))
        Assert.Equal({"Anna", "Ben"}, viewModel.Items.Select(Function(m) m.EmploymentName))

        Dim carla As New TeamMember With {.TeamId = team.TeamUID, .EmploymentName = "Carla"}
        viewModel.AddMember(carla)
        viewModel.AddMember(New TeamMember With {.TeamId = Guid.NewGuid()})

        Assert.Equal(3, viewModel.Items.Count)
        Assert.Equal(2, added.Count)
        Assert.Equal(2, saves)
    End Sub

End Class
