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
        ' first sorts after second both by SortId and by name, yet the repository returns it
        ' first.
        Dim first As New Team With {.TeamUID = Guid.NewGuid(), .Name = "B", .SortId = 2}
        Dim second As New Team With {.TeamUID = Guid.NewGuid(), .Name = "A", .SortId = 1}
        ' Teams exist only for the user's id.
        Dim teamsRepository = New InterfaceFake(Of ITeamsRepository)().Answer("GetEmploymentTeams",
            Function(args) If(DirectCast(args(0), Guid) = user, {first, second}, New Team() {})).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_Teams", Function(args) teamsRepository).Instance
        Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().
            Answer("GetEditTeamViewModel", Function(args) New EditTeamViewModel(unitOfWork)).
            Answer("GetFlatTaskEditViewModel", Function(args) New FlatTaskViewModel()).Instance
        Dim teams As New SolroTroTeamsViewModel(unitOfWork, user, Nothing, factory)
        ' The board reads the filter through a lambda, so each check sees the teams panel's
        ' current selection without the board being told of changes.
        Dim board As New TaskBoardViewModel(unitOfWork, factory, Function() teams.GetActiveFilter(), Nothing)

        Await teams.InitializeAsync()

        Dim taskOfFirst As New BoardTask With {.TaskUID = Guid.NewGuid(), .TeamUID = first.TeamUID}
        Dim taskOfSecond As New BoardTask With {.TaskUID = Guid.NewGuid(), .TeamUID = second.TeamUID}
        ' After initialization the team that sorts first is expected to be selected, not the first
        ' one returned.
        Assert.Same(second, teams.SelectedTeam)
        Assert.True(board.Tasks.TaskFitsInCurrentFilter(taskOfSecond))
        Assert.False(board.Tasks.TaskFitsInCurrentFilter(taskOfFirst))
        ' Changing the selection on the panel alone changes which tasks the board accepts.
        teams.SetSelectedContent(first.TeamUID)
        Assert.True(board.Tasks.TaskFitsInCurrentFilter(taskOfFirst))
        ' A task without a team id fits no team filter.
        Assert.False(board.Tasks.TaskFitsInCurrentFilter(New BoardTask With {.TaskUID = Guid.NewGuid()}))
    End Function

    <Fact>
    Public Async Function SelectSmartView_OffersNoViewThatIsLimitedToOtherEmploymentsOnly() As Task
        Dim user = Guid.NewGuid()
        Dim own As New Models.TaskManagement.SmartView With {.ViewUID = Guid.NewGuid(), .Name = "Mine", .TaskSelection = Models.TaskManagement.TaskSelectionListContents.Both,
            .Employments = New HashSet(Of Guid) From {user}, .Teams = New HashSet(Of Guid)}
        Dim others As New Models.TaskManagement.SmartView With {.ViewUID = Guid.NewGuid(), .Name = "Theirs", .TaskSelection = Models.TaskManagement.TaskSelectionListContents.Both,
            .Employments = New HashSet(Of Guid) From {Guid.NewGuid()}, .Teams = New HashSet(Of Guid)}
        ' Each view is stored with its name as ViewData.
        Dim stored = {own, others}.Select(Function(v) New Models.Common.View With {.ViewUID = v.ViewUID, .SerializationType = HumanResourcesEnums.ViewSerializations.Json, .ViewData = v.Name}).ToList()
        Dim views = New InterfaceFake(Of Models.Common.IViewsRepository)().Answer("GetViews", Function(args) stored).Instance
        ' Deserialize maps the stored name back to own and anything else to others.
        Dim json = New InterfaceFake(Of ViewModels.Common.IJSONConvertCommand)().Answer("Deserialize", Function(args) If(CStr(args(0)) = own.Name, own, others)).Instance
        Dim picker As New SelectSmartViewViewModel(views, user, {}, {}, jsonCommand:=json)

        Await picker.LoadSmartViewsAsync(Models.TaskManagement.TaskSelectionListContents.Both, True)

        ' Only own is offered. others is dropped because its employments hold just a foreign id.
        Assert.Equal({own}, picker.SmartViews)
    End Function

End Class
