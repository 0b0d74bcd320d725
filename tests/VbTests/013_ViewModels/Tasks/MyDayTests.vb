Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Solrotro
Imports Models.TaskManagement
Imports ViewModels.Notes
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.MyDay
Imports ViewModels.Solrotro.Tasks
Imports ViewModels.TaskManagement
Imports ViewModels.UseRequests
Imports Xunit

Public Class MyDayTests

    <Fact>
    Public Async Function MyDay_ListsTheOpenTasksOfTheIntervalAndCalendarsThoseWithAPlannedSpan() As Task
        Dim user = Guid.NewGuid()
        Dim day = Date.Today.AddHours(9)
        ' Three tasks fall on the same morning: planned spans two hours, instant has the same
        ' start and end, and done is in the Erledigt state.
        Dim planned As New TaskData With {.TaskUID = Guid.NewGuid(), .StateType = AufgabenStatusInternals.Neu, .PlannedStart = day, .PlannedEnd = day.AddHours(2)}
        Dim instant As New TaskData With {.TaskUID = Guid.NewGuid(), .StateType = AufgabenStatusInternals.Neu, .PlannedStart = day, .PlannedEnd = day}
        Dim done As New TaskData With {.TaskUID = Guid.NewGuid(), .StateType = AufgabenStatusInternals.Erledigt, .PlannedStart = day, .PlannedEnd = day.AddHours(1)}
        ' The fake returns the tasks only for the user's id and an empty list for any other id. So
        ' the assertions also show that the view model asks with the employment id it gets from
        ' the environment provider.
        Dim tasks = New InterfaceFake(Of ITasksRepository)().Answer("GetMyDayTasks",
            Function(args) If(DirectCast(args(0), Guid) = user, New List(Of TaskData) From {planned, instant, done}, New List(Of TaskData))).Instance
        Dim viewModel = NewMyDay(user, tasks)

        Await viewModel.LoadIntervalDataAsync()

        ' Entries without TaskData are filtered out. Ordering by whether an item is instant puts
        ' planned (False) before instant (True), so the check does not depend on the order the
        ' view model produced. The done task is expected to be left out.
        Assert.Equal({planned, instant}, viewModel.Entries.Select(Function(x) x.TaskData).Where(Function(x) x IsNot Nothing).OrderBy(Function(x) x Is instant))
        ' Only planned becomes an appointment, since instant has a zero-length span.
        Assert.Equal({planned}, viewModel.Appointments.Select(Function(x) x.Task))
    End Function

    <Fact>
    Public Async Function MyDay_SavesACalendarEditOfTheAppointmentThatATaskChangeAdded() As Task
        Dim user = Guid.NewGuid()
        Dim day = ViewModels.ViewModelBase.GetFirstDayOfWeek(Date.Today).AddHours(9)
        Dim instant As New TaskData With {.TaskUID = Guid.NewGuid(), .StateType = AufgabenStatusInternals.Neu, .PlannedStart = day, .PlannedEnd = day}
        ' Collects every TaskData passed to MarkAsChanged, in call order.
        Dim marked As New List(Of TaskData)
        Dim tasks = New InterfaceFake(Of ITasksRepository)().Answer("GetMyDayTasks", Function(args) New List(Of TaskData) From {instant}).
            Answer("MarkAsChanged", Function(args) As Object
                                        marked.Add(DirectCast(args(0), TaskData))
                                        Return Nothing
                                    End Function).Instance
        Dim viewModel = NewMyDay(user, tasks)
        Await viewModel.LoadIntervalDataAsync()

        ' Until now instant had no span, so loading created no appointment for it. Widening it to
        ' one hour and reporting the change is expected to add exactly one appointment, which
        ' Single then requires.
        instant.PlannedEnd = day.AddHours(1)
        viewModel.ChangeTaskData(instant)
        ' Moving the end of that calendar entry should mark the task as changed a second time.
        viewModel.Appointments.Single().EndDate = day.AddHours(2)

        ' Two entries of the same instance are expected: one for the task change and one for the
        ' calendar edit.
        Assert.Equal({instant, instant}, marked)
    End Function

    ''' <summary>My Day of the given user over the given tasks.</summary>
    Private Shared Function NewMyDay(user As Guid, tasks As ITasksRepository) As MyDayViewModel
        ' Properties are answered through their getter names, so get_Tasks makes the unit of
        ' work's Tasks return the given repository.
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_Tasks", Function(args) tasks).Instance
        ' The user id is converted to Guid? to match the nullable return type of
        ' GetUserEmploymentId.
        Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(args) CType(user, Guid?)).Instance
        Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(args) environment).Instance
        ' The variable is declared first and assigned below so that the
        ' GetEmploymentUseRequestsViewModel answer can capture it. That lambda runs only when it
        ' is called, after the assignment, so it receives the finished fake.
        Dim factory As ISolrotroViewModelsFactory = Nothing
        ' Each answer hands out a fresh child view model built on empty repository fakes, with
        ' Nothing for its other dependencies.
        factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().
            Answer("GetFlatTaskEditViewModel", Function(args) New FlatTaskViewModel()).
            Answer("GetNotesViewModel", Function(args) New NotesViewModel(New InterfaceFake(Of Models.Notes.INotesRepository)().Instance, user, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)).
            Answer("GetEmploymentUseRequestsViewModel", Function(args) New EmploymentUseRequestsViewModel(New InterfaceFake(Of Models.UseRequests.IUseRequestsRepository)().Instance, factory)).
            Answer("GetUseRequestPostsConversationViewModel", Function(args) New UseRequestPostsConversationViewModel(New InterfaceFake(Of Models.UseRequests.IUseRequestsRepository)().Instance, Nothing)).
            Answer("GetSelectSmartViewsViewModel", Function(args) New SelectSmartViewViewModel(New InterfaceFake(Of IViewsRepository)().Instance, user, {}, {})).Instance
        Return New MyDayViewModel(unitOfWork, factory, services)
    End Function

End Class
