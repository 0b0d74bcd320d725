Imports Lorvator.DataModels.HumanResources
Imports Repositories.Events
Imports ViewModels.EventManagement
Imports Xunit
Imports [Event] = Models.Events.Event

Namespace DataTests
    ''' <summary>013's demands of an event through 012's events unit of work on MariaDB.</summary>
    Public Class EventDemandsOnMariaDbTests
        ''' <summary>
        ''' Checks that the demands view model sums an event's planned and worked hours per cost
        ''' centre, taking the cost centre from the workplace each row is booked on. Three plans of
        ''' 6, 6 and 4 hours and one time row of 4 rounded hours with Kosten 20 are stored for a
        ''' single day. The event is then selected, and the test waits for the background load to
        ''' finish before reading the summaries.
        ''' </summary>
        <Fact>
        Public Sub WorktimeHoursAndCostsCountForTheCostcentreOfTheirWorkplace()
            Dim day = #2031-10-17#
            Dim ev As New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = "Jubiläum", .EventStart = day, .EventEnd = day}
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Bankett"}
            Dim costcentre As New FST_Kostenstellen With {.KostenstelleUID = Guid.NewGuid(), .Bezeichnung = "Bankettservice", .SortId = 3}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Saal", .BetriebUID = business.BetriebUID,
                                                          .AbteilungUID = department.AbteilungUID, .KostenstelleUID = costcentre.KostenstelleUID}
            Dim activity As New FST_Tätigkeiten With {.TätigkeitUID = Guid.NewGuid(), .Bezeichnung = "Service"}
            Store(business, department, costcentre, workplace, activity)
            Dim events As New EventsUnitOfWork(Contexts.ContextFactory)
            events.Events.Add(ev)
            events.SaveChanges()
            For Each hours In {6.0, 6.0, 4.0}
                Store(New Pläne With {.PlanUID = Guid.NewGuid(), .Buchungsdatum = day, .ArbeitsplatzUID = workplace.ArbeitsplatzUID, .TätigkeitUID = activity.TätigkeitUID,
                                      .VeranstaltungUID = ev.EventUID, .Stunden = hours})
            Next
            Store(New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = Guid.NewGuid(), .Buchungsdatum = day, .ArbeitsplatzUID = workplace.ArbeitsplatzUID,
                                       .VeranstaltungUID = ev.EventUID, .GerundetVon = day.AddHours(18), .GerundetBis = day.AddHours(22), .GerundetStd = 4, .Kosten = 20})
            Dim viewModel As New DemandsViewModel(New EventsUnitOfWork(Contexts.ContextFactory), Nothing, Nothing, Function() ev, Nothing)

            viewModel.HandleSelectedEventChanged(ev)
            ' Three plans plus one time row make four items. SpinUntil returns False after 20
            ' seconds, which fails the test instead of hanging it.
            Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Items.Count = 4 AndAlso viewModel.BusyOperations = 0, 20000))

            Dim summary = viewModel.Costcenters.Single()
            ' All rows use one workplace, so there is a single cost centre with SortId 3, 6 + 6 +
            ' 4 = 16 planned hours and 4 actual hours.
            Assert.Equal(("Bankettservice", 3, 16.0, 4.0), (summary.CostcenterName, summary.CostcenterSortId, summary.PlannedHours, summary.ActualHours))
            ' The expected 80 equals the time row's 4 rounded hours multiplied by its Kosten of
            ' 20.
            Assert.Equal(80.0, viewModel.Days.Single().ActualCosts)
        End Sub
    End Class
End Namespace
