Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' The lists and selections of 013 (open processes, users, locations, assignments, copied
    ''' absences) and the employee administration's repositories on MariaDB, each created as the
    ''' Kernel binds its interface.
    ''' </summary>
    Public Class SelectionsAndListsTests
        ''' <summary>The class the Kernel binds to the interface, given the Kernel's context factory.</summary>
        Private Shared Function Joined(Of TInterface)() As TInterface
            Return CType(Activator.CreateInstance(New DCS.Kernel(Contexts).DataComponentBindings(GetType(TInterface)), Contexts.ContextFactory), TInterface)
        End Function

        <Fact>
        Public Sub OpenProcessesListsTheUnpaidCancelledProcessesOfVisibleCustomers()
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Kontor"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Vertrieb"}
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Bäckerei Holm"}
            Dim hidden As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Nicht sichtbar"}
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Storniert", .Kürzel = "ST"}
            Dim canceled As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .IdPräfix = "R-", .VorgangsNr = 42, .IdSuffix = "/31", .Typ = 6, .Datum = Date.Today, .KundeUID = customer.KundeUID, .StatusUID = state.StatusUID}
            Dim paid As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .VorgangsNr = 43, .Typ = 6, .Datum = Date.Today, .KundeUID = customer.KundeUID, .BezahltAm = Date.Today}
            Dim bill As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .VorgangsNr = 44, .Typ = Vorgangstypen.Rechnung, .Datum = Date.Today, .KundeUID = customer.KundeUID}
            Dim ofHidden As New Vorgänge With {.VorgangUID = Guid.NewGuid(), .VorgangsNr = 45, .Typ = 6, .Datum = Date.Today, .KundeUID = hidden.KundeUID}
            Store(business, department, customer, hidden, state, canceled, paid, bill, ofHidden,
                  New Kundensichtbarkeiten With {.SichtbarkeitUID = Guid.NewGuid(), .KundeUID = customer.KundeUID, .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID})
            Try
                Dim list As New ViewModels.CustomerManagement.OpenProcessesViewModel(Joined(Of Models.CustomerManagement.ProcessList.IProcessListRepository)(), New Rethrowing(), {business.BetriebUID}, {department.AbteilungUID})
                list.LoadProcessesAsync().Wait()
                Dim process = list.Processes.Single()
                Assert.Equal("R-42/31", process.ProcessId)
                Assert.Equal("Bäckerei Holm", process.CustomerName)
                Assert.Equal("Storniert", process.StateName)
            Finally
                RemoveRows(Function(c) c.VorgängeSet, Function(x) x.KundeUID = customer.KundeUID OrElse x.KundeUID = hidden.KundeUID)
                RemoveRows(Function(c) c.KundensichtbarkeitenSet, Function(x) x.KundeUID = customer.KundeUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID OrElse x.KundeUID = hidden.KundeUID)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StatusUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub
        <Fact>
        Public Sub LocationIsFoundByItsTownWithItsPartnerAndDeleted()
            Dim partner As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle GmbH"}
            Dim town = "Wangen " & Guid.NewGuid().ToString("N")
            Dim hall As New Locations With {.LocationUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle", .PLZ = "88239", .Ort = town, .PartnerUID = partner.KundeUID, .MaximaleGäste = 400}
            Dim elsewhere As New Locations With {.LocationUID = Guid.NewGuid(), .Bezeichnung = "Stadthalle", .PLZ = "88131", .Ort = "Lindau"}
            Store(partner, hall, elsewhere)
            Try
                Dim selection As New ViewModels.LocationManagement.SelectLocationViewModel(Joined(Of Models.LocationManagement.ILocationsRepository)(), Nothing, Nothing) With {.SearchDescription = "halle", .SearchTown = town}
                selection.SearchAsync().Wait()
                Dim found = selection.Locations.Single()
                Assert.Equal("Stadthalle GmbH", found.Partner)
                Assert.Equal(400, found.MaxGuests)
                selection.SelectedLocation = found
                selection.deleteLocation()
                selection.saveLocation()
                Assert.Null(Joined(Of Models.LocationManagement.ILocationsRepository)().GetLocation(hall.LocationUID))
            Finally
                RemoveRows(Function(c) c.LocationsSet, Function(x) x.LocationUID = hall.LocationUID OrElse x.LocationUID = elsewhere.LocationUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = partner.KundeUID)
            End Try
        End Sub
    End Class
End Namespace
