Imports Models.Cashbook
Imports Models.Solrotro
Imports ViewModels.Solrotro.Cashbook
Imports Xunit

Public Class TeamBookingsTests

    ''' <summary>
    ''' Checks the order of the loaded bookings and that the creation commands depend on the context
    ''' the view model reads.
    ''' </summary>
    <Fact>
    Public Async Function TeamBookings_LoadByDayAndNumberAndAreCreatedOnlyForATeam() As Task
        Dim team = Guid.NewGuid()
        Dim day = New Date(2026, 12, 14)
        ' Stored out of order on purpose: a booking on the following day, then two on the same day
        ' numbered 7 and 2.
        Dim stored As IList(Of Booking) = {New Booking With {.Day = day.AddDays(1), .BookingNumber = 1},
                                           New Booking With {.Day = day, .BookingNumber = 7},
                                           New Booking With {.Day = day, .BookingNumber = 2}}
        ' Returns the list only for this team's id and an empty array otherwise, so a wrong id
        ' would load nothing.
        Dim bookings = New InterfaceFake(Of IBookingsRepository)().Answer("GetTeamBookings",
            Function(args) If(DirectCast(args(0), Guid) = team, stored, New Booking() {})).Instance
        ' "get_Bookings" is the Bookings property getter, so the unit of work hands out the fake
        ' repository.
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_Bookings", Function(args) bookings).Instance
        Dim context As TeamBookingsViewModel.TeamBookingContextData = Nothing
        ' The lambda captures the variable itself, so setting context later is seen without a new
        ' view model.
        Dim viewModel As New TeamBookingsViewModel(unitOfWork, Function() context)

        Await viewModel.LoadTeamBookings(team)

        ' Sorted by day, then number: the same-day bookings come as 2 then 7, and the next day's
        ' booking comes last.
        Assert.Equal({2, 7, 1}, viewModel.AllLinkedBookings.Select(Function(x) CInt(x.BookingNumber)))
        Assert.False(viewModel.CanCreateBooking)
        context = New TeamBookingsViewModel.TeamBookingContextData With {.TeamId = team}
        Assert.True(viewModel.CanCreateBookingsFromTemplate)
    End Function

End Class
