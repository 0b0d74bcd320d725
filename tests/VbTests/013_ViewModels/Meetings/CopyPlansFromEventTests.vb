Imports Models.Events
Imports Models.Plans
Imports ViewModels.EventManagement
Imports Xunit

Public Class CopyPlansFromEventTests

    <Fact>
    Public Sub CopyPlans_CopiesThePlansOfTheEventChosenLastToTodayByDefault()
        ' A fixed day that is not today lets the test tell a kept SelectedDay from the default of
        ' today.
        Dim day As New Date(2026, 6, 12)
        Dim first As New ListEvent With {.EventUID = Guid.NewGuid()}, second As New ListEvent With {.EventUID = Guid.NewGuid()}
        Dim plans As New Dictionary(Of Guid, Plan) From {{first.EventUID, New Plan With {.PlanId = Guid.NewGuid(), .Day = day, .Hours = 8}},
                                                         {second.EventUID, New Plan With {.PlanId = Guid.NewGuid(), .Day = day, .Hours = 4}}}
        ' GetEventPlans returns the plan of whichever event UID is passed as the first argument.
        Dim planRepository = New InterfaceFake(Of IPlansRepository)().Answer("GetEventPlans", Function(a) New List(Of Plan) From {plans(DirectCast(a(0), Guid))})
        Dim repository = New InterfaceFake(Of IEventsUnitOfWork)().Answer("get_Plans", Function(a) planRepository.Instance).Instance
        Dim viewModel As New CopyPlansFromEventViewModel(repository, New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Instance,
                                                         New InterfaceFake(Of IEventModuleCommandsFactory)().Instance, Nothing)

        viewModel.SelectedEvent = first
        ' SpinUntil returns False after five seconds if loading never finishes, which fails the
        ' assertion.
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.BusyOperations = 0, 5000))
        ' The day is chosen for the first event and then the event is switched. The expected
        ' Date.Today shows this day is not carried over to the second event.
        viewModel.SelectedDay = day
        viewModel.SelectedEvent = second
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.BusyOperations = 0, 5000))

        Dim copy = viewModel.GetNewPlans().Single()
        ' 4 hours proves the copy comes from the plan of the second event, the one chosen last.
        Assert.Equal(4.0, copy.Hours)
        Assert.Equal(Date.Today, copy.Day)
    End Sub

End Class
