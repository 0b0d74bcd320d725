Imports HumanResourcesEnums
Imports Models.EmployeesAdministration.Employee
Imports Models.Solrotro
Imports ViewModels.Services
Imports ViewModels.Solrotro.Me
Imports Xunit

''' <summary>
''' Checks loading the signed-in employee's own data, using name-keyed interface fakes in place of
''' the repositories and services.
''' </summary>
Public Class EditMyDataViewModelTests

    <Fact>
    Public Async Function EditMyData_LoadsTheSignedInEmployeeWithoutSummaryOrLoadingNotice() As Task
        Dim employee As New Employee With {.EmployeeUID = Guid.NewGuid(), .Salutation = AnredeEnum.Frau}
        ' The fake ignores its arguments, so any employment id yields this employee.
        Dim employees = New InterfaceFake(Of IEmployeeRepository)().Answer("GetEmployeeByEmploymentId", Function(args) employee).Instance
        ' get_EditEmployee is the getter of the EditEmployee property, answered like a method.
        Dim repository = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_EditEmployee", Function(args) employees).Instance
        ' The employment id is random; only its presence matters, since the repository fake
        ' answers every id.
        Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(args) CType(Guid.NewGuid(), Guid?)).Instance
        Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(args) environment).
            Answer("GetExceptionHandler", Function(args) New DataTests.MariaDb.Rethrowing()).
            Answer("GetLoadingNotificationService", Function(args) Nothing).Instance
        Dim viewModel As New EditMyDataViewModel(repository, services)
        Dim announced As New List(Of String)
        AddHandler viewModel.PropertyChanged, Sub(s, e) announced.Add(e.PropertyName)

        Await viewModel.InitializeAsync()

        Assert.Contains(NameOf(viewModel.Salutation), announced)
        Assert.Equal(AnredeEnum.Frau, viewModel.Salutation)
        ' Both vacation values stay at 0.
        Assert.Equal(0.0, viewModel.VacationRest)
        Assert.Equal(0.0, viewModel.VacationRestPreviousYear)
    End Function

End Class
