Imports ViewModels.Common
Imports Xunit

Public Class CalculationsTests

    <Fact>
    Public Sub BruttoNettoCalculator_AddsAndRemovesTheTaxPercentage()
        ' 100 plus 19 percent is 119.
        Assert.Equal(119D, BruttoNettoCalculator.GetBruttoAmount(100D, 19D))
        ' The reverse divides by 1.19: 119 becomes 100.
        Assert.Equal(100D, BruttoNettoCalculator.GetNettoAmount(119D, 19D))
        ' Only the tax share is returned: 7 percent of 100 is 7.
        Assert.Equal(7D, BruttoNettoCalculator.GetTaxAmount(100D, 7D))
        ' The Single overload is compared to three decimal places, because 100 × 1.07 in floating
        ' point need not land exactly on 107.
        Assert.Equal(107.0F, BruttoNettoCalculator.GetBruttoAmount(100.0F, 7.0F), 3)
    End Sub

    <Fact>
    Public Sub StampmodelsCalculator_KeepsEachStampOfASharedModelWithinThePlan()
        ' Start times use a 15-minute interval with an offset of 5. Each rounding mode also falls
        ' back to the plan, which the second worktime tests.
        Dim model As New Models.Stampingmodel.Stampingmodel With {.FromRoundingMode = HumanResourcesEnums.EVonZeitenRunden.MitAbrundungOrPlanbeginn, .FromRoundingIntervall = 15, .FromRoundingOff = 5,
            .UntilRoundingMode = HumanResourcesEnums.EBisZeitenRunden.MitAufrundungOrPlanbeginn}
        Dim calculator As New ViewModels.Stampingmodels.StampmodelsCalculator()
        Dim onTime As New Models.Employees.Worktime With {.PlanStart = #2031-05-05 08:00#, .PlanEnd = #2031-05-05 16:00#, .StampedStart = #2031-05-05 08:12#, .StampedEnd = #2031-05-05 15:50#}
        Dim outsidePlan As New Models.Employees.Worktime With {.PlanStart = #2031-05-06 08:00#, .PlanEnd = #2031-05-06 16:00#, .StampedStart = #2031-05-06 07:40#, .StampedEnd = #2031-05-06 16:20#}
        ' Inside the plan, a stamped start of 08:12 becomes 08:15. The end of 15:50 comes before
        ' the plan end and is kept as stamped.
        Assert.Equal((#2031-05-05 08:15#, #2031-05-05 15:50#), (calculator.GetRoundedFromTime(model, onTime), calculator.GetRoundedUntilTime(model, onTime).Value))
        ' Outside the plan, the stamps are pulled back to it: a start of 07:40 becomes 08:00 and
        ' an end of 16:20 becomes 16:00.
        Assert.Equal((#2031-05-06 08:00#, #2031-05-06 16:00#), (calculator.GetRoundedFromTime(model, outsidePlan), calculator.GetRoundedUntilTime(model, outsidePlan).Value))
    End Sub

End Class
