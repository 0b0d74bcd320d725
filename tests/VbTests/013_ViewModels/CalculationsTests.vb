Imports ViewModels.Common
Imports Xunit

Public Class CalculationsTests

    <Fact>
    Public Sub BruttoNettoCalculator_AddsAndRemovesTheTaxPercentage()
        Assert.Equal(119D, BruttoNettoCalculator.GetBruttoAmount(100D, 19D))
        Assert.Equal(100D, BruttoNettoCalculator.GetNettoAmount(119D, 19D))
        Assert.Equal(7D, BruttoNettoCalculator.GetTaxAmount(100D, 7D))
        Assert.Equal(107.0F, BruttoNettoCalculator.GetBruttoAmount(100.0F, 7.0F), 3)
    End Sub

End Class
