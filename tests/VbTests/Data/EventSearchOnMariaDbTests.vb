Imports Lorvator.DataModels.HumanResources
Imports Models.Events
Imports Repositories.Events
Imports ViewModels.EventManagement.Search
Imports ViewModels.Services
Imports Xunit

Namespace DataTests
    ''' <summary>013's event search on 012's events repository on MariaDB, with the signed-in user's rights.</summary>
    Public Class EventSearchOnMariaDbTests
        ''' <summary>
        ''' Checks that the event search lists an event that is visible to the signed-in user's
        ''' business and department. The event is saved through the events repository, and a
        ''' Sichtbarkeiten row ties it to a business and a department. Fakes of the services,
        ''' environment and rights interfaces hand the view model those same ids.
        ''' </summary>
        <Fact>
        Public Async Function SearchFindsTheEventsOfTheUsersBusinessesAndDepartments() As Task
            Dim businessId = Guid.NewGuid(), companyId = Guid.NewGuid(), departmentId = Guid.NewGuid()
            Dim fair As New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = businessId, .Name = "Messe", .Shortname = "ME",
                .EventStart = #2036-06-10#, .EventEnd = #2036-06-12#, .Visibility = HumanResourcesEnums.Events.EventVisibilities.Company}
            Dim events As New EventsRepository(Contexts.ContextFactory)
            events.Add(fair)
            Save(AddressOf events.SaveChanges)
            Store(New Sichtbarkeiten With {.SichtbarkeitUID = Guid.NewGuid(), .BetriebUID = businessId, .AbteilungUID = departmentId, .LinkUID = fair.EventUID, .LinkTyp = HumanResourcesEnums.SichtbarkeitLinkTypen.Events})

            ' Answer names the faked method and the lambda supplies its result. The business and
            ' department ids in the rights tuple match the visibility row.
            Dim rights = New InterfaceFake(Of IGetUserEmploymentRightsResolver)().
                Answer("GetRights", Function(a) (Businesses:=CType({businessId}, IEnumerable(Of Guid)), Companies:=CType({companyId}, IEnumerable(Of Guid)), Departments:=CType({departmentId}, IEnumerable(Of Guid))))
            Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().
                Answer("GetUserEmploymentId", Function(a) CType(Guid.NewGuid(), Guid?)).Answer("GetUserEmploymentRightsResolver", Function(a) rights.Instance)
            Dim services = New InterfaceFake(Of IServicesFactory)().
                Answer("GetEnvironmentProvider", Function(a) environment.Instance).Answer("GetExceptionHandler", Function(a) New Rethrowing())
            ' The search day, 2036-06-11, lies within the fair's dates of 10 to 12 June.
            Dim search As New SearchEventViewModel(New EventsUnitOfWork(Contexts.ContextFactory).Events, services.Instance, #2036-06-11#)

            Await search.LoadEventsAsync()
            Assert.Contains(search.Events, Function(found) found.EventUID = fair.EventUID)
        End Function
    End Class
End Namespace
