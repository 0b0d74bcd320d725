Imports Lorvator.DataModels.HumanResources
Imports Repositories.Assignments
Imports Repositories.CustomerManagement
Imports Repositories.Events
Imports Repositories.MissingsSummary
Imports Repositories.Settlements
Imports Repositories.Wishes
Imports ViewModels.Services
Imports ViewModels.Settlements
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' The navigations of 009's model that 012's queries read, through the repositories and screens
    ''' that read them, on MariaDB.
    ''' </summary>
    Public Class MappedNavigationsOnMariaDbTests
        ''' <summary>
        ''' Stores an employee and one employment of theirs in a single save, linked by
        ''' MitarbeiterUID. Tests reference the returned employment's BeschäftigungUID, not the
        ''' employee's id, so any name they expect must be read through the employment to the
        ''' employee. Business and department are set only when a test passes them.
        ''' </summary>
        Private Shared Function StoreEmployment(name As String, Optional businessId As Guid = Nothing, Optional departmentId As Guid = Nothing) As ADR_Beschäftigungen
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = name}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = businessId, .StammabteilungUID = departmentId}
            Store(employee, employment)
            Return employment
        End Function

        <Fact>
        Public Async Function SettlementScreenListsAStoredBatchWithItsCreator() As Task
            Dim companyId = Guid.NewGuid()
            ' This employment becomes the batch's ErstellerUID below. CreatorShortname can only
            ' equal the stored Rufname if the screen follows the batch to the employment and then
            ' to the employee.
            Dim creator = StoreEmployment("Tom")
            Dim year = Date.Today.Year
            Store(New FST_Firmen With {.FirmaUID = companyId, .Bezeichnung = "Nordwerk"},
                  New Abrechnungsläufe With {.AbrechnungslaufUID = Guid.NewGuid(), .FirmaUID = companyId, .ErstellerUID = creator.BeschäftigungUID, .Bezeichnung = "01",
                                             .Von = New Date(year, 1, 1), .Bis = New Date(year, 1, 31), .ErstelltAm = Date.Today})
            ' The screen gets the creator's employment and only this company's id, so
            ' LoadDataAsync reads through the settlement unit of work on the suite's database.
            Dim screen As New SettlementViewModel(New SettlementsUnitOfWork(Contexts.ContextFactory), creator.BeschäftigungUID, {companyId}, New InterfaceFake(Of IExceptionHandler)().Instance, enumNamesConverter:=New GermanEnumNamesService())

            Await screen.LoadDataAsync()
            ' Single fails if the company's list holds anything other than the one stored batch.
            Assert.Equal("Tom", screen.Batches.Single().CreatorShortname)
        End Function

        <Fact>
        Public Sub MissingsSummarySumsTheRequiredTimesOfTheRange()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid()
            ' This employment carries the business and department that the summary is filtered by
            ' below.
            Dim employment = StoreEmployment("Ida", businessId, departmentId)
            Store(New FST_Betriebe With {.BetriebUID = businessId}, New FST_Abteilungen With {.AbteilungUID = departmentId},
                  New ADR_Sollzeiten With {.BeschäftigungUID = employment.BeschäftigungUID, .Datum = #2031-02-03#, .SollStunden = 8, .SollTage = 1},
                  New ADR_Sollzeiten With {.BeschäftigungUID = employment.BeschäftigungUID, .Datum = #2031-02-04#, .SollStunden = 4, .SollTage = 0.5},
                  New ADR_Sollzeiten With {.BeschäftigungUID = employment.BeschäftigungUID, .Datum = #2031-02-10#, .SollStunden = 8, .SollTage = 1},
                  New ADR_Beschäftigungsjahresdaten With {.BeschäftigungUID = employment.BeschäftigungUID, .Jahr = 2031, .AnzahlUrlaubstage = 365})

            ' The range runs from 1 to 10 February 2031. Each filter holds one value, and Single
            ' expects exactly one summary row for this employment.
            Dim summary = New MissingsSummaryRepository(Contexts.ContextFactory).GetMissingsSummary(#2031-02-01#, #2031-02-10#, False, {businessId}, {departmentId},
                {CType(0, HumanResourcesEnums.MitarbeiterKategorie)}, {CType(0, HumanResourcesEnums.Beschäftigungsstatus)}).Single()
            ' Budget hours are 8 + 4 + 8 = 20 and days are 1 + 0.5 + 1 = 2.5, so the row dated 10
            ' February counts and the range end is inclusive. The expected 10.0 vacation days
            ' equals the ten days of the range: 365 days in the 365-day year 2031 is one per day.
            Assert.Equal((20.0, 2.5, 10.0), (summary.BudgetHours, summary.BudgetDays, summary.DueVacationDays))
        End Sub

        <Fact>
        Public Sub EventFunctionNamesItsEditor()
            ' The function's BearbeiterUID is this employment, not the employee row, so EditorName
            ' tests the path from function through employment to Rufname.
            Dim editor = StoreEmployment("Lars")
            Dim eventId = Guid.NewGuid()
            Store(New EventFunctions With {.FunctionUID = Guid.NewGuid(), .EventUID = eventId, .BearbeiterUID = editor.BeschäftigungUID, .Bezeichnung = "Einlass"})

            Assert.Equal("Lars", New FunctionsRepository(Contexts.ContextFactory).GetEventFunctions(eventId).Single().EditorName)
        End Sub

        <Fact>
        Public Async Function CostCentersAndWishtypesAreThoseOfTheirBusinesses() As Task
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid()}
            Dim costCenter As New FST_Kostenstellen With {.KostenstelleUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            Dim wishtype As New FST_Wunschbuchtypen With {.WunschbuchtypUID = Guid.NewGuid(), .Bezeichnung = "Frei", .FST_Betriebe = New List(Of FST_Betriebe)}
            costCenter.FST_Betriebe.Add(business)
            wishtype.FST_Betriebe.Add(business)
            ' Adding both rows in one context also adds the business they reach through their
            ' FST_Betriebe collections. The shared instance is inserted once, so the business
            ' needs no Store of its own.
            Store(costCenter, wishtype)

            Dim costCenters = Await New CostCentersRepository(Contexts.ContextFactory).GetCostCentersAsync({business.BetriebUID})
            ' BusinessIds must be exactly the one business, read back through the cost center's
            ' navigation to its businesses.
            Assert.Equal({business.BetriebUID}, costCenters.Single(Function(x) x.Id = costCenter.KostenstelleUID).BusinessIds)
            Dim wishtypes = New WishtypesRepository(Contexts.ContextFactory).GetWishtypes({business.BetriebUID})
            Assert.Equal({business.BetriebUID}, wishtypes.Single(Function(x) x.TypeUID = wishtype.WunschbuchtypUID).Businesses)
            ' The employee portal's wishtypes query runs through GetItems and must find the same
            ' wishtype for the business.
            Dim portalWishtypes = New WishtypesRepository(Contexts.ContextFactory).GetItems(New ViewModels.EmployeePortal.Queries.WishTypesQuery({business.BetriebUID}))
            Assert.Contains(portalWishtypes, Function(x) x.TypeUID = wishtype.WunschbuchtypUID)
            ' A business id that was never stored must not yield the cost center, so the result is
            ' filtered by business rather than listing every cost center.
            Assert.DoesNotContain(Await New CostCentersRepository(Contexts.ContextFactory).GetCostCentersAsync({Guid.NewGuid()}), Function(x) x.Id = costCenter.KostenstelleUID)
        End Function

        <Fact>
        Public Sub CustomerContactProjectsAreThoseTheContactIsPartnerOf()
            Dim contactId = Guid.NewGuid()
            Dim project As New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .KundeUID = Guid.NewGuid(), .Bezeichnung = "Umbau", .Beginn = #2031-01-01#}
            ' Both projects belong to one customer, but only "Umbau" has a Kundenprojektpartner
            ' row for the contact.
            Store(project, New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .KundeUID = project.KundeUID, .Bezeichnung = "Wartung", .Beginn = #2031-01-01#},
                  New Kundenprojektpartner With {.ProjektpartnerUID = Guid.NewGuid(), .ProjektUID = project.KundenprojektUID, .AnsprechpartnerUID = contactId})

            ' Single proves that "Wartung" is left out; it belongs to the same customer but does
            ' not have the contact as partner.
            Assert.Equal(project.KundenprojektUID, New CustomerProjectsRepository(Contexts.ContextFactory).GetCustomerContactProjects(contactId).Single().ProjectUID)
        End Sub
    End Class
End Namespace
