Imports Lorvator.DataModels.HumanResources
Imports Repositories.Solrotro
Imports ViewModels.ReservationBook
Imports ViewModels.Services
Imports Xunit

Namespace DataTests
    ''' <summary>The reservation book through SolrotroUnitOfWork on MariaDB.</summary>
    Public Class ReservationBookOnMariaDbTests
        ''' <summary>
        ''' Stores two rooms in different businesses with three reservations for today and opens the
        ''' reservation book. It expects the default-business filter first and all rooms once the
        ''' filter is off, then moves one reservation while another is selected.
        ''' </summary>
        <Fact>
        Public Async Function OtherBusinessesRoomsShowTheirReservationsAndAMoveChangesOnlyTheMovedReservation() As Task
            Dim planner As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Rita", .Name = "Saal"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = planner.MitarbeiterUID}
            ' Each room gets its own new business id; home's business becomes the user's default
            ' business below.
            Dim home As New Räume With {.RaumUID = Guid.NewGuid(), .BetriebUID = Guid.NewGuid(), .Bezeichnung = "Saal"}
            Dim other As New Räume With {.RaumUID = Guid.NewGuid(), .BetriebUID = Guid.NewGuid(), .Bezeichnung = "Keller"}
            ' Chor runs 8 to 9 and Yoga 10 to 11 in home, and Skat 12 to 13 in other, all today.
            Dim reservations = {NewReservation(home, 8, "Chor", employment), NewReservation(home, 10, "Yoga", employment), NewReservation(other, 12, "Skat", employment)}
            Store(planner, employment, home, other, reservations(0), reservations(1), reservations(2))
            Dim ids = reservations.Select(Function(r) r.ReservierungUID).ToList()
            Try
                ' The book and the edit, task list and remindings view models that the fake
                ' factory hands out all receive this one unit of work, which the test later saves.
                Dim work As New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
                Dim factory = New InterfaceFake(Of IReservationBookViewModelsFactory)().
                    Answer("GetEditReservationViewModel", Function(a) New ViewModels.Rooms.EditReservationViewModel(work, Nothing, Nothing)).
                    Answer("GetTaskListViewModel", Function(a) New ViewModels.TaskManagement.TaskListViewModel(work, Nothing, Nothing, Nothing)).
                    Answer("GetLinkedRemindingsViewModel", Function(a) New ViewModels.Remindings.LinkedRemindingsViewModel(work.Remindings)).Instance
                ' DefaultBusiness is home's business, so the initial room filter keeps only Chor
                ' and Yoga.
                Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentData", Function(a) New Models.Employees.Employment With {.DefaultBusiness = home.BetriebUID}).Instance
                Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(a) environment).Instance
                Dim viewModel As New ReservationBookViewModel(work, factory, services)
                Await viewModel.Initialize()
                ' Shown keeps the order of ids, so this compares which reservations are present,
                ' not their order in the view model.
                Assert.Equal({ids(0), ids(1)}, Shown(viewModel, ids))

                viewModel.FilterEmploymentDefaultBusinessRooms = False
                ' The filter change is not awaited, so WaitFor polls until rooms are loaded and
                ' all three reservations are shown.
                Await WaitFor(Function() viewModel.Rooms.Count > 0 AndAlso Shown(viewModel, ids).Count = 3)
                Assert.Equal(ids, Shown(viewModel, ids))

                ' The user selects Yoga once the reload's own selection has been loaded for editing.
                Await WaitFor(Function() Equals(viewModel.EditReservationViewModel.SelectedReservation?.Id, viewModel.SelectedReservation?.Id))
                ' Selecting Yoga is what the edit view model is expected to follow.
                viewModel.SelectedReservation = viewModel.Reservations.Single(Function(r) r.Id = ids(1))
                Await WaitFor(Function() (viewModel.EditReservationViewModel.SelectedReservation?.Id = ids(1)).GetValueOrDefault())
                ' Chor is moved while Yoga stays selected.
                Dim moved = viewModel.Reservations.Single(Function(r) r.Id = ids(0))
                moved.StartDate = Date.Today.AddHours(14)
                moved.EndDate = Date.Today.AddHours(15)
                viewModel.ChangeReservation(moved)
                ' The move must leave the edit view model on Yoga.
                Assert.Equal("Yoga", viewModel.EditReservationViewModel.SelectedReservation.Title)
                work.SaveChanges()
                ' A new unit of work reads from the database, and the range from today to tomorrow
                ' covers all three reservations.
                Dim stored = New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing).ReservationBook.GetReservations(Date.Today, Date.Today.AddDays(1))
                ' Chor now starts at 14:00 while Yoga keeps its 10:00 start.
                Assert.Equal({Date.Today.AddHours(14), Date.Today.AddHours(10)}, {stored.Single(Function(r) r.Id = ids(0)).StartDate, stored.Single(Function(r) r.Id = ids(1)).StartDate})
                Assert.Equal("Yoga", stored.Single(Function(r) r.Id = ids(1)).Titel)
            Finally
                ' Reservations are removed before their rooms, and the employment before the
                ' employee.
                RemoveRows(Function(c) c.RaumreservierungenSet, Function(x) ids.Contains(x.ReservierungUID))
                RemoveRows(Function(c) c.RäumeSet, Function(x) x.RaumUID = home.RaumUID OrElse x.RaumUID = other.RaumUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = planner.MitarbeiterUID)
            End Try
        End Function

        ''' <summary>
        ''' Each reservation lasts one hour from the given hour today, with the same employment as
        ''' creator and editor.
        ''' </summary>
        Private Shared Function NewReservation(room As Räume, hour As Integer, title As String, employment As ADR_Beschäftigungen) As Raumreservierungen
            Return New Raumreservierungen With {.ReservierungUID = Guid.NewGuid(), .RaumUID = room.RaumUID, .Titel = title, .Beginn = Date.Today.AddHours(hour), .Ende = Date.Today.AddHours(hour + 1),
                .ErstellerUID = employment.BeschäftigungUID, .BearbeiterUID = employment.BeschäftigungUID, .ErstelltAm = Date.Now}
        End Function

        ''' <summary>
        ''' Returns the subset of ids present in viewModel.Reservations, in the order of ids.
        ''' </summary>
        Private Shared Function Shown(viewModel As ReservationBookViewModel, ids As List(Of Guid)) As List(Of Guid)
            Return ids.Where(Function(id) viewModel.Reservations.Any(Function(r) r.Id = id)).ToList()
        End Function
    End Class
End Namespace
