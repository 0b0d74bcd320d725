Imports Lorvator.DataModels.HumanResources
Imports Repositories.Events
Imports ViewModels.EventManagement
Imports Xunit
Imports [Event] = Models.Events.Event

Namespace DataTests
    ''' <summary>013's event page with its demands and wishes on 012's events unit of work on MariaDB.</summary>
    Public Class EventWishesDaySwitchOnMariaDbTests
        ''' <summary>
        ''' Checks that when the event page switches to another event, the wishes shown follow the
        ''' new event's day. Shared master data is stored once. For each day, a lambda creates a
        ''' one-day event with an 8-hour plan and one employee of the department who wishes to work
        ''' that day. The page loads two such events in turn and must then show only that day's
        ''' wisher.
        ''' </summary>
        <Fact>
        Public Async Function TheWishesFollowTheDayOfTheEventSwitchedTo() As Task
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Seehotel"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            Dim costcentre As New FST_Kostenstellen With {.KostenstelleUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Herd", .BetriebUID = business.BetriebUID,
                                                          .AbteilungUID = department.AbteilungUID, .KostenstelleUID = costcentre.KostenstelleUID}
            Dim activity As New FST_Tätigkeiten With {.TätigkeitUID = Guid.NewGuid(), .Bezeichnung = "Koch"}
            Dim wishtype As New FST_Wunschbuchtypen With {.WunschbuchtypUID = Guid.NewGuid(), .Bezeichnung = "Wunschdienst", .Kürzel = "W"}
            Store(business, department, costcentre, workplace, activity, wishtype)
            ' An event of one day with one open demand, and an employee of its department who wishes to work that day.
            Dim eventWithWish = Function(day As Date, nickname As String)
                                    Dim ev As New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = business.BetriebUID, .Name = "Bankett", .EventStart = day, .EventEnd = day}
                                    Dim events As New EventsUnitOfWork(Contexts.ContextFactory)
                                    events.Events.Add(ev)
                                    events.SaveChanges()
                                    Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(),
                                                                                    .StammbetriebUID = business.BetriebUID, .StammabteilungUID = department.AbteilungUID}
                                    ' The contract row with 160 monthly hours, the wish on the
                                    ' event's day and the plan booked on the event are all stored
                                    ' for the new employment in one call.
                                    Store(New ADR With {.MitarbeiterUID = employment.MitarbeiterUID, .Rufname = nickname}, employment,
                                          New ADR_Beschäftigungsvertragsdaten With {.BeschäftigungUID = employment.BeschäftigungUID, .Monatsstunden = 160},
                                          New ADR_Wünsche With {.BeschäftigungUID = employment.BeschäftigungUID, .Datum = day, .WunschbuchtypUID = wishtype.WunschbuchtypUID},
                                          New Pläne With {.PlanUID = Guid.NewGuid(), .Buchungsdatum = day, .ArbeitsplatzUID = workplace.ArbeitsplatzUID,
                                                          .TätigkeitUID = activity.TätigkeitUID, .VeranstaltungUID = ev.EventUID, .Stunden = 8})
                                    Return ev
                                End Function
            Dim viewModel As New EventViewModel(New EventsUnitOfWork(Contexts.ContextFactory), New InterfaceFake(Of Models.Events.IEventsDataComponentSystem)().Instance,
                                                New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Instance, New InterfaceFake(Of IEventModuleCommandsFactory)().Instance,
                                                New ViewModels.CommandComponentSystem())
            ' Both parts of the page are initialised before any event is loaded, so the loads
            ' inside the loop are what must update them.
            Await viewModel.InitializeDemandsAsync()
            Await viewModel.InitializeWishesAsync()

            ' After the first pass the first wisher's row is still in the database, so showing
            ' only the second wisher on the second day proves that the wishes follow the selected
            ' day.
            For Each shown In {(day:=#2032-01-09#, wisher:="Mia"), (day:=#2032-01-14#, wisher:="Tom")}
                Await viewModel.EventDetails.LoadEventAsync(eventWithWish(shown.day, shown.wisher).EventUID)
                Dim wishers = Function() viewModel.Wishes.Items.Select(Function(w) w.EmployeeNickname).ToList()
                ' The result of SpinUntil is not checked. After up to 20 seconds, the two
                ' assertions below decide whether the view caught up.
                Threading.SpinWait.SpinUntil(Function() wishers().SequenceEqual({shown.wisher}) AndAlso viewModel.Demands.BusyOperations + viewModel.Wishes.BusyOperations = 0, 20000)
                ' The demands part is expected to select the loaded event's only day.
                Assert.Equal(shown.day, viewModel.Demands.SelectedDay)
                Assert.Equal({shown.wisher}, wishers())
            Next
        End Function
    End Class
End Namespace
