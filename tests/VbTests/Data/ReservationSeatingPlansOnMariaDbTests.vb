Imports HumanResourcesEnums.Rooms
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Rooms
Imports ViewModels.Rooms
Imports Xunit

Namespace DataTests
    ''' <summary>013's seating plans of a room reservation through 012's rooms unit of work on MariaDB.</summary>
    Public Class ReservationSeatingPlansOnMariaDbTests
        ''' <summary>
        ''' Stores a template seating plan for a room and assigns it to a reservation under the name
        ''' Morgen. It edits the diagram twice and expects exactly one copy beside the unchanged
        ''' template.
        ''' </summary>
        <Fact>
        Public Sub SecondDrawingEditUpdatesTheOneBackupOfTheTemplate()
            Dim services As New SignedIn()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Olga", .Name = "Tafel", .Rufname = "Olga"}
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Schlosshotel"}
            Dim room As New Räume With {.RaumUID = Guid.NewGuid(), .Bezeichnung = "Spiegelsaal", .BetriebUID = business.BetriebUID}
            ' The template has Typ Template and diagram {0}; the test expects it to still hold 0
            ' after both edits.
            Dim template As New Tischpläne With {.TischplanUID = Guid.NewGuid(), .ErstellerUID = services.Employment, .RaumUID = room.RaumUID, .Bezeichnung = "Tisch A",
                                                  .Typ = SeatingPlanTypes.Template, .ErstelltAm = #2031-03-01#, .Tischdiagramm = {0}}
            Dim reservationId = Guid.NewGuid()
            Store(business, employee, New ADR_Beschäftigungen With {.BeschäftigungUID = services.Employment, .MitarbeiterUID = employee.MitarbeiterUID, .Von = #2030-01-01#}, room, template,
                  New RaumreservierungsTischpläne With {.ZuweisungUID = Guid.NewGuid(), .ReservierungUID = reservationId, .TischplanUID = template.TischplanUID, .Bezeichnung = "Morgen"})
            Dim rooms As New RoomsUnitOfWork(Contexts.ContextFactory)
            Dim viewModel As New ReservationSeatingPlansViewModel(rooms, services, New InterfaceFake(Of IRoomsModuleCommandFactory)().Instance, Function() Nothing)
            ' Wait blocks until the plans assigned to reservationId are loaded.
            viewModel.LoadPlansAsync(reservationId).Wait()

            ' Each edit is saved as the reservation screen saves it: the diagram edits first, then the unit of work.
            For Each diagram In {New Byte() {1}, New Byte() {2}}
                viewModel.PlanDiagramData = diagram
                Assert.True(viewModel.SaveLocalChangesToRepositoryAsync().Result)
                rooms.SaveChanges()
            Next

            Using context = Contexts.ContextFactory.Invoke()
                Dim plans = context.TischpläneSet.Where(Function(p) p.RaumUID = room.RaumUID).ToList()
                ' Ordered by Typ, the template comes first with Typ 0. The copy, named from the
                ' template and the assignment as Tisch A-Morgen, has Typ 3. Single on each diagram
                ' also checks that it holds exactly one byte.
                Assert.Equal({("Tisch A", 0, CByte(0)), ("Tisch A-Morgen", 3, CByte(2))},
                             plans.OrderBy(Function(p) p.Typ).Select(Function(p) (p.Bezeichnung, p.Typ, p.Tischdiagramm.Single())))
            End Using
        End Sub
    End Class
End Namespace
