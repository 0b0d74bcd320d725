Imports Models.Cashbook
Imports Models.Events
Imports ViewModels.EventManagement
Imports Xunit

Public Class EventBookingsTests

    <Fact>
    Public Async Function EventBookings_ListTheEventsBookingsByReportGroupAndDayAndAreClearedByAFailedLoad() As Task
        Dim festival = Guid.NewGuid()
        Dim day = New Date(2026, 7, 3)
        ' The bookings are stored out of order across two report groups and two days.
        Dim stored As IList(Of Booking) = {New Booking With {.Day = day, .BookingNumber = 3, .DayReportGroupSortId = 2},
                                           New Booking With {.Day = day.AddDays(1), .BookingNumber = 1, .DayReportGroupSortId = 1},
                                           New Booking With {.Day = day, .BookingNumber = 2, .DayReportGroupSortId = 1}}
        Dim bookings = New InterfaceFake(Of IBookingsRepository)().Answer("GetEventBookings",
            Function(args) If(DirectCast(args(0), Guid) = festival, stored, Nothing)).Instance
        Dim unitOfWork = New InterfaceFake(Of IEventsUnitOfWork)().Answer("get_Bookings", Function(args) bookings).Instance
        Dim viewModel As New BookingsViewModel(unitOfWork, New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Instance, Nothing)

        Await viewModel.LoadBookingsAsync(festival)
        ' The order 2, 1, 3 puts report group 1 first (booking 2 on the day, then booking 1 on the
        ' next day) and group 2 last.
        Assert.Equal({2, 1, 3}, viewModel.AllLinkedBookings.Select(Function(x) CInt(x.BookingNumber)))

        Await viewModel.LoadBookingsAsync(Guid.NewGuid())
        ' A failed load must clear the list instead of leaving the previous event's bookings.
        Assert.Empty(viewModel.AllLinkedBookings)
    End Function

    <Fact>
    Public Async Function EventBookings_CanNoLongerBeCreatedOnceTheEventIsCleared() As Task
        Dim viewModel As New BookingsViewModel(New InterfaceFake(Of IEventsUnitOfWork)().Instance, New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Instance, Nothing)
        ' A money account is selected, so loading an event is the only other thing that enables
        ' creating a booking.
        viewModel.SelectedMoneyAccount = New MoneyAccount()
        Await viewModel.LoadBookingsAsync(Guid.NewGuid())
        Assert.True(viewModel.CanCreateBooking)

        ' Clearing the selected event must disable booking creation again.
        viewModel.HandleSelectedEventChanged(Nothing)
        Assert.False(viewModel.CanCreateBooking)
    End Function

End Class
