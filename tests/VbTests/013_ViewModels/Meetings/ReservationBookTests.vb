Imports Models.ReservationBook
Imports Models.Rooms
Imports Models.TaskManagement
Imports ViewModels.ReservationBook
Imports ViewModels.TaskManagement
Imports Xunit

''' <summary>
''' Checks the room filter of ReservationBookViewModel and TaskListViewModel's filtered delete.
''' </summary>
Public Class ReservationBookTests

    <Fact>
    Public Async Function ReservationBook_ShowsTheRoomReservationsOfTheSelectedRoomsOnly() As Task
        ' The repository returns office before hall, but the view model lists hall first,
        ' following SortId 1 before 2.
        Dim hall As New Room With {.Id = Guid.NewGuid(), .SortId = 1}, office As New Room With {.Id = Guid.NewGuid(), .SortId = 2}
        Dim inHall As New Reservation With {.Id = Guid.NewGuid(), .Typ = ReservationTyp.Room, .RoomId = hall.Id, .StartDate = Date.Today, .EndDate = Date.Today.AddHours(2)}
        Dim inOffice As New Reservation With {.Id = Guid.NewGuid(), .Typ = ReservationTyp.Room, .RoomId = office.Id, .StartDate = Date.Today, .EndDate = Date.Today.AddHours(1)}
        ' beamer is a device reservation without a RoomId, so deselecting rooms never hides it.
        Dim beamer As New Reservation With {.Id = Guid.NewGuid(), .Typ = ReservationTyp.Device, .StartDate = Date.Today, .EndDate = Date.Today.AddHours(1)}
        ' GetReservations returns all three reservations whatever arguments it gets.
        Dim book = New InterfaceFake(Of IReservationBookRepository)().Answer("GetReservations", Function(a) New List(Of Reservation) From {inHall, inOffice, beamer})
        Dim roomList = New InterfaceFake(Of IRoomsRepository)().Answer("GetBusinessRooms", Function(a) New List(Of Room) From {office, hall})
        Dim repository = New InterfaceFake(Of IReservationBookUnitOfWork)().Answer("get_ReservationBook", Function(a) book.Instance).Answer("get_RoomsList", Function(a) roomList.Instance)
        ' GetReservation builds a room reservation with the requested id, always placed in hall.
        Dim rooms = New InterfaceFake(Of IRoomsUnitOfWork)().Answer("get_RoomReservations", Function(a) New InterfaceFake(Of IRoomReservationsRepository)().
            Answer("GetReservation", Function(b) New RoomReservation With {.Id = DirectCast(b(0), Guid), .RoomId = hall.Id}).Instance)
        ' The factory returns real child view models built on the rooms unit of work.
        Dim factory = New InterfaceFake(Of IReservationBookViewModelsFactory)().
            Answer("GetEditReservationViewModel", Function(a) New ViewModels.Rooms.EditReservationViewModel(rooms.Instance, Nothing, Nothing)).
            Answer("GetTaskListViewModel", Function(a) New TaskListViewModel(rooms.Instance, Nothing, Nothing, Nothing)).
            Answer("GetLinkedRemindingsViewModel", Function(a) New ViewModels.Remindings.LinkedRemindingsViewModel(Nothing))
        Dim viewModel As New ReservationBookViewModel(repository.Instance, factory.Instance)

        Await viewModel.Initialize()
        Assert.Equal({hall, office}, viewModel.Rooms.Select(Function(r) r.SelectableObject))
        Assert.Equal(3, viewModel.Reservations.Count)

        ' Deselecting office hides only inOffice; the hall and device reservations stay visible.
        viewModel.Rooms.Single(Function(r) r.SelectableObject Is office).IsSelected = False
        Assert.Equal({inHall, beamer}, viewModel.Reservations)

        ' An edit made while the device reservation is selected leaves it as it is.
        Await DataTests.WaitFor(Function() viewModel.EditReservationViewModel.IsReservationSelected)
        ' This selection change happens only after the edit view model reports a selected
        ' reservation.
        viewModel.SelectedReservation = beamer
        viewModel.EditReservationViewModel.OnReservationPropertiesChanged()
        Assert.Null(beamer.RoomId)
        ' After beamer is removed and office is selected again, the list shows inHall and
        ' inOffice. The removal therefore survives re-filtering.
        viewModel.RemoveSelectedReservation()
        viewModel.Rooms.Single(Function(r) r.SelectableObject Is office).IsSelected = True
        Assert.Equal({inHall, inOffice}, viewModel.Reservations)
    End Function

    <Fact>
    Public Async Function TaskList_ShowsTheMeetingTasksThatPassTheFilterAndPassesADeleteOnToItsListener() As Task
        Dim anna = Guid.NewGuid(), meeting = Guid.NewGuid()
        Dim annasTask As New TaskData With {.TaskUID = Guid.NewGuid(), .EditorUID = anna}
        Dim othersTask As New TaskData With {.TaskUID = Guid.NewGuid(), .EditorUID = Guid.NewGuid()}
        Dim deleted As New List(Of TaskData)
        ' GetMeetingTasks returns both tasks only for the meeting's id and an empty list for any
        ' other id.
        Dim tasks = New InterfaceFake(Of ITasksRepository)().
            Answer("GetMeetingTasks", Function(a) If(DirectCast(a(0), Guid) = meeting, New List(Of TaskData) From {othersTask, annasTask}, New List(Of TaskData))).
            Answer("Delete", Function(a)
                                 deleted.Add(DirectCast(a(0), TaskData))
                                 Return Nothing
                             End Function)
        Dim repository = New InterfaceFake(Of IFlatTaskUnitOfWork)().Answer("get_TaskRepository", Function(a) tasks.Instance)
        Dim saves = 0
        ' Counts the SaveChanges calls the task list makes on its registered listener.
        Dim listener = New InterfaceFake(Of ViewModels.IAutoSaveListener)().Answer("SaveChanges", Function(a)
                                                                                                     saves += 1
                                                                                                     Return Nothing
                                                                                                 End Function)
        Dim viewModel As New TaskListViewModel(repository.Instance, Nothing, Nothing, Nothing)
        viewModel.AddListener(listener.Instance)

        Await viewModel.LoadTasks(TaskListViewModel.TaskLinkTyp.Meeting, meeting)
        Assert.Equal({othersTask, annasTask}, viewModel.Tasks)

        ' Once the filter leaves only Anna's task visible, that task becomes the selection.
        viewModel.SetVisibleTasks(Function(t) t.EditorUID = anna)
        Assert.Same(annasTask, viewModel.SelectedTask)
        ' The delete reaches the repository for Anna's task only. Tasks shows just tasks that pass
        ' the filter, so othersTask stays hidden and the list ends empty.
        viewModel.DeleteTask()

        Assert.Equal({annasTask}, deleted)
        Assert.Empty(viewModel.Tasks)
        ' The delete triggers exactly one SaveChanges on the listener.
        Assert.Equal(1, saves)
    End Function

End Class
