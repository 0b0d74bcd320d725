Imports HumanResourcesEnums
Imports Models.Solrotro
Imports Models.TaskManagement
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.Calendar
Imports Xunit

Public Class StartPageTests

    <Fact>
    Public Async Function StartPage_CountsTheUsersCompletedAndWorkingTasks() As Task
        Dim user = Guid.NewGuid()
        Dim tasks = New InterfaceFake(Of ITasksRepository)().Answer("GetEmploymentTasks",
            Function(args) If(DirectCast(args(0), Guid) <> user, New List(Of TaskData),
                              New List(Of TaskData)({0, 10, 20, 30, 35, 40}.Select(Function(state) New TaskData With {.TaskUID = Guid.NewGuid(), .StateType = CType(state, AufgabenStatusInternals)})))).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_Tasks", Function(args) tasks).Instance
        Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(args) CType(user, Guid?)).Instance
        Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(args) environment).Instance
        Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().Answer("GetCalendarViewModel", Function(args) New CalendarViewModel(unitOfWork)).Instance
        Dim page As New SolroTrotartPageViewModel(unitOfWork, factory, services)

        Await page.InitializeAsync()

        Assert.Equal(2, page.CompletedTasksCount)
        Assert.Equal(3, page.WorkingTasksCount)
    End Function

End Class
