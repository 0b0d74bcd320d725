Imports Models.EmployeesAdministration
Imports ViewModels.WageElements
Imports Xunit

Public Class WageElementAssignmentTests

    <Fact>
    Public Sub Amount_RecomputesFigureAndCostsAndTellsTheBoundFieldsAndTheOwner()
        ' The starting figures are one unit, a factor of 12.5 and a cost factor of 1.2.
        Dim assignment As New WageElementAssignment With {.Amount = 1, .Factor = 12.5D, .CostFactor = 1.2D}
        Dim told As New List(Of WageElementAssignment), changed As New List(Of String)
        ' The callback stands for the owner and records each assignment it is told about.
        Dim viewModel As New WageElementAssignmentViewModel(assignment, Sub(a) told.Add(a))
        AddHandler viewModel.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)

        ' 4 × 12.5 gives a Figure of 50, and 50 × 1.2 gives Costs of 60.
        viewModel.Amount = 4

        Assert.Equal((50D, 60D), (viewModel.Figure, viewModel.Costs))
        ' Change notices come in the order Amount, Figure, Costs, so bound fields see the new
        ' amount before the derived values.
        Assert.Equal({"Amount", "Figure", "Costs"}, changed)
        ' The owner is told exactly once, with the model object itself.
        Assert.Same(assignment, told.Single())
    End Sub

End Class
