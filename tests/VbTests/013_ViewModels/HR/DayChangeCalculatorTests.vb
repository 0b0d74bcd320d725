Imports HumanResourcesEnums
Imports Models.DayChange
Imports ViewModels.DayChange
Imports Xunit

Namespace ViewModelsHR
    Public Class DayChangeCalculatorTests

        <Fact>
        Public Sub GetWrongPlans_MovesTimesBeforeTheChangeToThePreviousDay_AndTimesAfterItToTheNextDay()
            Dim bar = Guid.NewGuid, hotel = Guid.NewGuid
            ' For each business, this maps the time of the day change to the day that times on the
            ' far side of it belong to.
            Dim hours As New Dictionary(Of Guid, Tuple(Of TimeSpan, Tageswechseltypen)) From {
                {bar, Tuple.Create(New TimeSpan(6, 0, 0), Tageswechseltypen.Vortag)},
                {hotel, Tuple.Create(New TimeSpan(22, 0, 0), Tageswechseltypen.NaechsterTag)}}
            ' 02:00 is before the bar's 06:00 change, so this time belongs to the previous day;
            ' the 08:00 shift keeps its booking date.
            Dim lateShift As New Time With {.PlanUID = Guid.NewGuid, .BusinessUID = bar, .BookingDate = #2024-03-05#, .StartDate = #2024-03-05 02:00#}
            Dim dayShift As New Time With {.PlanUID = Guid.NewGuid, .BusinessUID = bar, .BookingDate = #2024-03-05#, .StartDate = #2024-03-05 08:00#}
            ' 23:00 is after the hotel's 22:00 change, so this time belongs to the next day.
            Dim nightShift As New Time With {.PlanUID = Guid.NewGuid, .BusinessUID = hotel, .BookingDate = #2024-03-05#, .StartDate = #2024-03-05 23:00#}

            ' The result maps each wrongly booked plan's id to its correct booking date, and
            ' correctly booked plans are left out.
            Dim wrong = New DayChangeCalculator().GetWrongPlans({lateShift, dayShift, nightShift}, hours)

            Assert.Equal(2, wrong.Count)
            Assert.Equal(#2024-03-04#, wrong(lateShift.PlanUID))
            Assert.Equal(#2024-03-06#, wrong(nightShift.PlanUID))
        End Sub

    End Class
End Namespace
