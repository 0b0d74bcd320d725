Imports Models.Rooms
Imports ViewModels.Rooms
Imports Xunit

''' <summary>
''' Checks how overlaps among one room's reservations decide validity and whether a save happens.
''' </summary>
Public Class ReservationOverlapTests

    <Fact>
    Public Sub EditReservation_IsInvalidWhileAnotherReservationOfItsRoomOverlaps()
        Dim hall = Guid.NewGuid()
        Dim day As New Date(2026, 5, 4)
        ' The seminar runs from 9 to 12 with post-processing until 13. Lunch starts at 12.5, so it
        ' misses the seminar itself but falls inside the post-processing window.
        Dim seminar As New RoomReservation With {.Id = Guid.NewGuid(), .RoomId = hall, .From = day.AddHours(9), .Until = day.AddHours(12), .PostProcessingUntil = day.AddHours(13)}
        Dim lunch As New RoomReservation With {.Id = Guid.NewGuid(), .RoomId = hall, .From = day.AddHours(12.5), .Until = day.AddHours(14)}
        Dim stored = {seminar, lunch}
        ' Only reservations whose RoomId is in the passed id list come back, so both hall
        ' reservations are compared.
        Dim reservations = New InterfaceFake(Of IRoomReservationsRepository)().Answer("GetRoomReservations",
            Function(args) stored.Where(Function(r) DirectCast(args(0), IEnumerable(Of Guid)).Contains(r.RoomId)).ToList())
        Dim repository = New InterfaceFake(Of IRoomsUnitOfWork)().Answer("get_RoomReservations", Function(a) reservations.Instance)
        Dim viewModel As New EditReservationViewModel(repository.Instance, Nothing, Nothing)

        viewModel.SelectedReservation = lunch
        ' Lunch overlaps the seminar's post-processing, so the selection is invalid.
        Assert.True(viewModel.HasInvalidReservations)

        ' Moving lunch to start at 13 makes it begin exactly when post-processing ends. The test
        ' expects that touching boundary to count as no overlap.
        lunch.From = day.AddHours(13)
        viewModel.OnReservationPropertiesChanged()
        Assert.False(viewModel.HasInvalidReservations)

        ' With From 13 and Until 12.9 the range ends before it starts, and the view model again
        ' reports invalid.
        lunch.Until = day.AddHours(12.9)
        viewModel.OnReservationPropertiesChanged()
        Assert.True(viewModel.HasInvalidReservations)
    End Sub

    <Fact>
    Public Async Function Reservation_IsSavedOnlyOnceNoOtherReservationOfItsRoomOverlapsIt() As Task
        Dim hall = Guid.NewGuid()
        Dim day As New Date(2026, 5, 4)
        ' The two reservations overlap from 11 to 12.
        Dim seminar As New RoomReservation With {.Id = Guid.NewGuid(), .RoomId = hall, .From = day.AddHours(9), .Until = day.AddHours(12)}
        Dim lunch As New RoomReservation With {.Id = Guid.NewGuid(), .RoomId = hall, .From = day.AddHours(11), .Until = day.AddHours(14)}
        Dim reservations = New InterfaceFake(Of IRoomReservationsRepository)().Answer("GetRoomReservations", Function(args) New List(Of RoomReservation) From {seminar, lunch})
        Dim saves = 0
        Dim repository = New InterfaceFake(Of IRoomsUnitOfWork)().Answer("get_RoomReservations", Function(a) reservations.Instance).
            Answer("SaveChanges", Function(a)
                                      saves += 1
                                      Return Nothing
                                  End Function)
        ' The data component system, services and command factory are empty fakes that answer with
        ' defaults.
        Dim viewModel As New ReservationViewModel(repository.Instance, New InterfaceFake(Of IRoomsDataComponentSystem)().Instance,
            New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Instance, New InterfaceFake(Of IRoomsModuleCommandFactory)().Instance, New ViewModels.CommandComponentSystem())
        viewModel.ReservationDetails.SelectedReservation = lunch
        viewModel.ReservationDetails.HasChanges = True

        ' While lunch overlaps the seminar the save is refused, so SaveChanges is never called.
        Await viewModel.SaveChangesAsync()
        Assert.Equal(0, saves)

        ' Starting lunch at 12 only touches the seminar's end. After the change notice, one save
        ' goes through and HasChanges is cleared.
        lunch.From = day.AddHours(12)
        viewModel.ReservationDetails.OnReservationPropertiesChanged()
        Await viewModel.SaveChangesAsync()
        Assert.Equal(1, saves)
        Assert.False(viewModel.ReservationDetails.HasChanges)
    End Function

End Class
