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
            Using context = ContextFactory()
                context.FST_BetriebeSet.Add(open)
                context.FST_BetriebeSet.Add(cancelled)
                context.SaveChanges()
            End Using

            Dim businesses As New Assignments.BusinessesRepository(ContextFactory)
            Dim ids = {open.BetriebUID, cancelled.BetriebUID}
            Assert.Equal({"Werk Ost"}, businesses.GetBusinesses(ids).Select(Function(b) b.Name).ToArray())
            Assert.Equal(2, businesses.GetBusinesses(ids, deleted:=True).Count())
            Assert.Contains(businesses.GetBusinesses({Guid.Empty}, IfContainsAllItemLoadAll:=True), Function(b) b.BusinessUID = open.BetriebUID)
        End Sub
    End Class
End Namespace
