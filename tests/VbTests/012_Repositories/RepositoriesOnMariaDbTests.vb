Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>
    ''' 012's repositories on the suite's MariaDB (services/10-mariadb.sh, 20-schema.sh), each
    ''' handed the Func(Of Entities) that the Kernel hands it.
    ''' </summary>
    Public Class RepositoriesOnMariaDbTests
        Private Shared ReadOnly ContextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())

        ''' <summary>Writes rows straight through Entities, for what the repository under test only reads.</summary>
        Private Shared Sub Store(ParamArray rows As Object())
            Using context = ContextFactory()
                For Each row In rows
                    context.Set(row.GetType()).Add(row)
                Next
                context.SaveChanges()
            End Using
        End Sub

        <Fact>
        Public Sub StatesAreSavedLoadedAndCancelled()
            Dim states As New Common.StatesRepository(ContextFactory)
            Dim state As New Models.Common.State With {.StateUID = Guid.NewGuid(), .Name = "Offen", .ShortName = "OF", .Type = StatuswerteTypen.Task, .HotkeyModifiers = 5}
            states.Add(state)
            states.SaveChanges()

            Dim again As New Common.StatesRepository(ContextFactory)
            Dim loaded = again.GetState(state.StateUID)
            Assert.Equal("Offen", loaded.Name)
            Assert.Equal(5, CInt(loaded.HotkeyModifiers))

            again.Delete(loaded)
            again.SaveChanges()
            Dim afterwards As New Common.StatesRepository(ContextFactory)
            Assert.DoesNotContain(afterwards.GetStates(StatuswerteTypen.Task, False), Function(s) s.StateUID = state.StateUID)
            Assert.Contains(afterwards.GetStates(StatuswerteTypen.Task, True), Function(s) s.StateUID = state.StateUID)
        End Sub

        <Fact>
        Public Sub CustomerAddressesAreSavedAndFoundByCustomer()
            Dim customerId = Guid.NewGuid()
            Dim addresses As New CustomerManagement.CustomerAddressesRepository(ContextFactory)
            addresses.Add(New Models.CustomerManagement.CustomerAddress With {.CustomerAddressUID = Guid.NewGuid(), .CustomerUID = customerId, .Name = "Filiale Nord", .City = "Kiel", .PostCode = "24103"})
            addresses.SaveChanges()

            Dim found = New CustomerManagement.CustomerAddressesRepository(ContextFactory).GetCustomerAddresses({customerId}).Single()
            Assert.Equal("Filiale Nord", found.Name)
            Assert.Equal("Kiel", found.City)
        End Sub

        <Fact>
        Public Sub BusinessesLeaveCancelledOnesOutUnlessAsked()
            Dim open As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Werk Ost", .Kürzel = "WO", .TageswechselTyp = 1}
            Dim cancelled As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Werk Alt", .Kürzel = "WA", .Storno = True}
            Store(open, cancelled)

            Dim businesses As New Assignments.BusinessesRepository(ContextFactory)
            Dim ids = {open.BetriebUID, cancelled.BetriebUID}
            Assert.Equal({"Werk Ost"}, businesses.GetBusinesses(ids).Select(Function(b) b.Name).ToArray())
            Assert.Equal(2, businesses.GetBusinesses(ids, deleted:=True).Count())
            Assert.Contains(businesses.GetBusinesses({Guid.Empty}, IfContainsAllItemLoadAll:=True), Function(b) b.BusinessUID = open.BetriebUID)
        End Sub

        <Fact>
        Public Sub RoomsAndTheirReservationsWithinAPeriod()
            Dim businessId = Guid.NewGuid()
            Store(New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Tagungshaus", .Kürzel = "TH"})
            Dim rooms As New Rooms.RoomsRepository(ContextFactory)
            Dim room As New Models.Rooms.Room With {.Id = Guid.NewGuid(), .BusinessId = businessId, .Name = "Saal 1", .Shortname = "S1", .Color = 7}
            rooms.Add(room)
            ' Rooms are a data component: they are saved into the shared context, as the data
            ' component system's proxy does.
            Using context = New DataComponentContextFactory(ContextFactory, Nothing).CreateContext()
                rooms.SaveChanges(context)
                context.EntitiesContext.SaveChanges()
            End Using
            Assert.Equal({"Saal 1"}, New Rooms.RoomsRepository(ContextFactory).GetBusinessRooms(businessId).Select(Function(r) r.Name).ToArray())

            Dim inside As New Raumreservierungen With {.ReservierungUID = Guid.NewGuid(), .RaumUID = room.Id, .Titel = "Schulung", .Beginn = #2031-03-02 09:00:00#, .Ende = #2031-03-02 12:00:00#, .AnzahlPersonen = 12}
            Dim across As New Raumreservierungen With {.ReservierungUID = Guid.NewGuid(), .RaumUID = room.Id, .Titel = "Messe", .Beginn = #2031-03-30 09:00:00#, .Ende = #2031-04-02 12:00:00#}
            Store(inside, across)

            Dim book As New ReservationBook.ReservationBookRepository(ContextFactory)
            Dim found = book.GetReservations(#2031-03-01#, #2031-03-31#).Where(Function(r) r.RoomId = room.Id).ToList()
            Assert.Equal({"Schulung"}, found.Select(Function(r) r.Titel).ToArray())
            Assert.Equal(7, found(0).Color)
            Assert.Equal(Models.ReservationBook.ReservationTyp.RoomReservation, found(0).Typ)

            book.Delete(found(0))
            book.SaveChanges()
            Assert.Empty(New ReservationBook.ReservationBookRepository(ContextFactory).GetReservations(#2031-03-01#, #2031-03-31#).Where(Function(r) r.RoomId = room.Id))
        End Sub
    End Class
End Namespace
