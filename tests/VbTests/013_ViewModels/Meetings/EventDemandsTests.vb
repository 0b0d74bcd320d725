Imports Models.Events
Imports Models.Plans
Imports Worktime = Models.Worktimes.Worktime
Imports IWorktimesRepository = Models.Worktimes.IWorktimesRepository
Imports ViewModels.EventManagement
Imports Xunit
Imports [Event] = Models.Events.Event

Public Class EventDemandsTests

    <Fact>
    Public Sub Demands_SumTheEventsPlansAndWorktimesPerDayAndTheSelectedDaysHalfHours()
        Dim day As New Date(2026, 6, 12)
        ' The event runs on a single day, and preparation starts the day before.
        Dim ev As New [Event] With {.EventUID = Guid.NewGuid(), .EventStart = day, .EventEnd = day, .PreparationStart = day.AddDays(-1)}
        Dim kitchen = Guid.NewGuid()
        ' There is one preparation-day plan of 4 hours without an employment. The event day has
        ' one 8-hour plan with a 0.5 break and an employment, and one 2-hour plan without an
        ' employment.
        Dim plans As New List(Of Plan) From {
            New Plan With {.EventId = ev.EventUID, .DepartmentId = kitchen, .Day = day.AddDays(-1), .Hours = 4, .From = day.AddHours(-16), .Until = day.AddHours(-15)},
            New Plan With {.EventId = ev.EventUID, .DepartmentId = kitchen, .Day = day, .Hours = 8, .Break = 0.5, .EmploymentId = Guid.NewGuid(), .From = day.AddHours(9), .Until = day.AddHours(10)},
            New Plan With {.EventId = ev.EventUID, .DepartmentId = kitchen, .Day = day, .Hours = 2}}
        Dim worktime As New Worktime With {.EventId = ev.EventUID, .Day = day, .WorkedHours = 6}
        Dim planRepository = New InterfaceFake(Of IPlansRepository)().Answer("GetEventPlans", Function(a) plans)
        Dim worktimes = New InterfaceFake(Of IWorktimesRepository)().Answer("GetEventWorktimes", Function(a) New List(Of Worktime) From {worktime})
        Dim repository = New InterfaceFake(Of IEventsUnitOfWork)().Answer("get_Plans", Function(a) planRepository.Instance).Answer("get_Worktimes", Function(a) worktimes.Instance)
        ' The event getter always returns ev, and the other services are Nothing.
        Dim viewModel As New DemandsViewModel(repository.Instance, Nothing, Nothing, Function() ev, Nothing)
        Dim daysSelected As New List(Of Date)
        ' Every SelectedDayChanged is recorded so the order of day selections can be checked.
        AddHandler viewModel.SelectedDayChanged, Sub(d) daysSelected.Add(d)

        viewModel.HandleSelectedEventChanged(ev)
        ' Loading runs in the background. The test waits until four items are present and no
        ' operation is busy.
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Items.Count = 4 AndAlso viewModel.BusyOperations = 0, 5000))

        ' The plan hours are 4 + (8 - 0.5) + 2 = 13.5, and the worktime hours are the single
        ' worktime's 6.
        Assert.Equal({13.5, 6.0}, {viewModel.PlanHours, viewModel.WorktimeHours})
        ' The preparation day holds 4 hours. The event day holds 7.5 + 2 = 9.5 hours and is
        ' flagged as the event day, not as preparation.
        Assert.Equal({(day.AddDays(-1), 4.0, False, True), (day, 9.5, True, False)},
                     viewModel.Days.OrderBy(Function(d) d.Day).Select(Function(d) (d.Day, d.PlannedHours, d.IsEventDay, d.IsPreparationDay)))
        ' Loading selects the event day, whose half hours each count the one employed plan.
        Assert.Equal({1, 1, 1}, viewModel.Hours.Select(Function(h) h.PlannedEmployments))

        viewModel.SelectedDay = day.AddDays(-1)
        ' The preparation day's plan has no employment, so its half hours show zero employments.
        Assert.Equal({0, 0, 0}, viewModel.Hours.Select(Function(h) h.PlannedEmployments))
        ' The event day was selected by loading before the preparation day was chosen by hand.
        Assert.Equal({day, day.AddDays(-1)}, daysSelected)
    End Sub

End Class
