Imports Models.Infoboard
Imports Models.Repositories
Imports ViewModels.Infoboard
Imports Xunit

''' <summary>
''' Checks when InfoboardViewModel queries plans again as SelectedDay moves.
''' </summary>
Public Class InfoboardTests

    <Fact>
    Public Sub Infoboard_LoadsTheWeeksPlansOnlyWhenTheDayMovesIntoAnotherWeek()
        Dim hotel = Guid.NewGuid(), kitchen = Guid.NewGuid()
        Dim monday As New Date(2026, 3, 9)
        ' Two plans sit at offsets 0 and 6 from monday, one at offset 7, and one belongs to
        ' another department. Only the first two should show for a day in the first week.
        Dim plans = {New Plan With {.EmployeeName = "Mon", .BookingDay = monday},
                     New Plan With {.EmployeeName = "Sun", .BookingDay = monday.AddDays(6)},
                     New Plan With {.EmployeeName = "next Mon", .BookingDay = monday.AddDays(7)},
                     New Plan With {.EmployeeName = "other department", .BookingDay = monday, .EmploymentDefaultDepartmentUID = Guid.NewGuid()}}
        ' All plans share the hotel business. Plans without a department get kitchen, so only
        ' "other department" falls outside the department list passed to the view model.
        For Each plan In plans
            plan.BusinessUID = hotel
            If plan.EmploymentDefaultDepartmentUID = Guid.Empty Then plan.EmploymentDefaultDepartmentUID = kitchen
        Next
        Dim planLoads = 0, taskLoads = 0
        Dim planRepository = New InterfaceFake(Of IGenericReadOnlyRepository(Of Plan, Guid))().Answer("GetItems",
            Function(args)
                planLoads += 1
                ' The fake compiles the query the view model passes and filters the array with it.
                ' The result therefore reflects the view model's own week and department criteria.
                Return plans.Where(DirectCast(args(0), IQuery(Of Plan)).AsExpression().Compile()).ToList()
            End Function)
        Dim taskRepository = New InterfaceFake(Of IGenericRepository(Of Task))().Answer("GetItems",
            Function(args)
                taskLoads += 1
                Return New Task() {}
            End Function)
        Dim repository = New InterfaceFake(Of IInfoboardUnitOfWork)().
            Answer("get_Plans", Function(a) planRepository.Instance).
            Answer("get_Tasks", Function(a) taskRepository.Instance)
        Dim viewModel As New InfoboardViewModel(repository.Instance, Nothing, Nothing, {hotel}, {kitchen}, Nothing, HumanResourcesEnums.PlanStatus.Vorschlag, 0)

        viewModel.SelectedDay = monday.AddDays(2)
        ' Loading finishes off the calling thread, so the test polls for up to 5000 ms until Plans
        ' is set.
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Plans IsNot Nothing, 5000))
        Assert.Equal({"Mon", "Sun"}, viewModel.Plans.Select(Function(p) p.EmployeeName))

        ' Offset 4 is still in the same week. Tasks load a second time, but the plan count must
        ' stay at one.
        viewModel.SelectedDay = monday.AddDays(4)
        Assert.True(Threading.SpinWait.SpinUntil(Function() taskLoads = 2 AndAlso Not viewModel.IsBusy, 5000))
        Assert.Equal(1, planLoads)

        ' Offset 7 starts the next week, so plans are queried again and only "next Mon" remains.
        viewModel.SelectedDay = monday.AddDays(7)
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Plans.Any(Function(p) p.EmployeeName = "next Mon"), 5000))
        Assert.Equal(2, planLoads)
        Assert.Single(viewModel.Plans)
    End Sub

End Class
