Imports Models.Infoboard
Imports ViewModels.Infoboard
Imports Xunit

''' <summary>
''' Compiles the query's expression and runs it over an in-memory array, so the filter is checked
''' without a database.
''' </summary>
Public Class ReservationsQueryTests

    <Fact>
    Public Sub ReservationsQuery_KeepsTheReservationsThatOverlapTheDay()
        Dim hotel = Guid.NewGuid(), kitchen = Guid.NewGuid()
        Dim day As New Date(2026, 3, 10)
        ' "day before" ends one minute before midnight and is dropped, while "overnight" ends
        ' exactly at midnight and is kept, so a reservation ending at the day's start still counts
        ' as overlapping.
        Dim reservations = {
            New ReservedResources With {.Title = "evening", .BusinessUID = hotel, .From = day.AddHours(18), .Until = day.AddHours(23)},
            New ReservedResources With {.Title = "overnight", .BusinessUID = hotel, .From = day.AddHours(-4), .Until = day},
            New ReservedResources With {.Title = "next day", .BusinessUID = hotel, .From = day.AddDays(1), .Until = day.AddDays(1).AddHours(2)},
            New ReservedResources With {.Title = "day before", .BusinessUID = hotel, .From = day.AddHours(-6), .Until = day.AddMinutes(-1)},
            New ReservedResources With {.Title = "kitchen", .BusinessUID = hotel, .DepartmentUID = kitchen, .From = day.AddHours(9), .Until = day.AddHours(10)},
            New ReservedResources With {.Title = "other business", .BusinessUID = Guid.NewGuid(), .From = day.AddHours(9), .Until = day.AddHours(10)}}

        ' The time 14:30 still selects the whole day: the 18:00 slot after it is kept. The
        ' department list is empty, and the kitchen reservation, which has a department, drops
        ' out.
        Dim filter = New ReservationsQuery({hotel}, {}, day.AddHours(14.5)).AsExpression().Compile()
        ' Where keeps the array's order, so the expected titles follow it.
        Assert.Equal({"evening", "overnight"}, reservations.Where(filter).Select(Function(r) r.Title))

        ' Listing the kitchen department lets its 9:00 to 10:00 reservation through, and midnight
        ' as the time still covers that slot.
        filter = New ReservationsQuery({hotel}, {kitchen}, day).AsExpression().Compile()
        Assert.Contains("kitchen", reservations.Where(filter).Select(Function(r) r.Title))
    End Sub

End Class
