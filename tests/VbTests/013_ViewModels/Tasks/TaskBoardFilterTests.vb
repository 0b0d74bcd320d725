Imports Models.Organization
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports ViewModels.Organization.Teams
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.Tasks
Imports ViewModels.TaskManagement
Imports Xunit

Public Class TaskBoardFilterTests

    <Fact>
    Public Async Function TaskBoard_ShowsTheTasksOfTheTeamSelectedOnTheTeamsPanel() As Task
        Dim user = Guid.NewGuid()
        Dim first As New Team With {.TeamUID = Guid.NewGuid(), .Name = "B", .SortId = 2}
        Dim second As New Team With {.TeamUID = Guid.NewGuid(), .Name = "A", .SortId = 1}
        Dim teamsRepository = New InterfaceFake(Of ITeamsRepository)().Answer("GetEmploymentTeams",
            Function(args) If(DirectCast(args(0), Guid) = user, {first, second}, New Team() {})).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_Teams", Function(args) teamsRepository).Instance
        Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().
            Answer("GetEditTeamViewModel", Function(args) New EditTeamViewModel(unitOfWork)).
            Answer("GetFlatTaskEditViewModel", Function(args) New FlatTaskViewModel()).Instance
        Dim teams As New SolroTroTeamsViewModel(unitOfWork, user, Nothing, factory)
        Dim board As New TaskBoardViewModel(unitOfWork, factory, Function() teams.GetActiveFilter(), Nothing)

        Await teams.InitializeAsync()

        Dim taskOfFirst As New BoardTask With {.TaskUID = Guid.NewGuid(), .TeamUID = first.TeamUID}
        Dim taskOfSecond As New BoardTask With {.TaskUID = Guid.NewGuid(), .TeamUID = second.TeamUID}
        Assert.Same(second, teams.SelectedTeam)
        Assert.True(board.Tasks.TaskFitsInCurrentFilter(taskOfSecond))
        Assert.False(board.Tasks.TaskFitsInCurrentFilter(taskOfFirst))
        teams.SetSelectedContent(first.TeamUID)
        Assert.True(board.Tasks.TaskFitsInCurrentFilter(taskOfFirst))
        Assert.False(board.Tasks.TaskFitsInCurrentFilter(New BoardTask With {.TaskUID = Guid.NewGuid()}))
    End Function

End Class
