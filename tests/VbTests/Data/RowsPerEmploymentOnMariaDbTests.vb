Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employment
Imports Models.Organization
Imports Repositories.EmployeesAdministration.Employment
Imports Repositories.EmployeePortal
Imports Repositories.Events
Imports Repositories.Organization
Imports ViewModels.EventManagement
Imports Xunit
Imports [Event] = Models.Events.Event
Imports PortalWish = Models.EmployeePortal.Wish

Namespace DataTests
    ''' <summary>
    ''' Two rows of one employment on MariaDB, stored by 012's writers or summed by its time
    ''' accounts: 009 keys wishes by employment and day, year figures by employment and year, team
    ''' members by employment and team, and equalizations by their own id.
    ''' </summary>
    Public Class RowsPerEmploymentOnMariaDbTests
        ''' <summary>
        ''' xUnit creates a new class instance for every test, so each test gets fresh ids here, and
        ''' the change made to the employment in the balance test does not carry over to the other
        ''' tests.
        ''' </summary>
        Private ReadOnly _employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Lina"}
        ''' <summary>
        ''' The home business id and home department id are random and no rows exist for them. The
        ''' wishes test uses them only as the demand's filter.
        ''' </summary>
        Private ReadOnly _employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = _employee.MitarbeiterUID,
            .StammbetriebUID = Guid.NewGuid(), .StammabteilungUID = Guid.NewGuid()}

        <Fact>
        Public Sub TheEventWishesShowTheWishesOfTwoDaysOfOneEmployment()
            Dim days = {#2032-03-04#, #2032-03-05#}
            Dim wishtype As New FST_Wunschbuchtypen With {.WunschbuchtypUID = Guid.NewGuid(), .Kürzel = "F"}
            ' The employment is stored together with a row of contract data keyed by the same
            ' employment id.
            Store(_employee, _employment, wishtype, New ADR_Beschäftigungsvertragsdaten With {.BeschäftigungUID = _employment.BeschäftigungUID})
            Dim wishes As New WishesRepository(Contexts.ContextFactory)
            ' Two wishes of the same employment on consecutive days. Wishes are keyed by
            ' employment and day, so both rows can exist side by side.
            For Each wishDay In days
                wishes.Add(New PortalWish With {.EmploymentUID = _employment.BeschäftigungUID, .Day = wishDay, .TypeUID = wishtype.WunschbuchtypUID})
            Next
            wishes.SaveChanges()
            Dim ev As New [Event] With {.EventUID = Guid.NewGuid()}
            ' The factory always returns the same event, which has only an id. The other
            ' dependencies are passed as Nothing.
            Dim viewModel As New EventWishesViewModel(New EventsUnitOfWork(Contexts.ContextFactory), Nothing, Nothing, Nothing, Function() ev)
            viewModel.HandleSelectedDemandChanged(New Models.Events.Demand With {.BusinessId = _employment.StammbetriebUID, .DepartmentId = _employment.StammabteilungUID})
            ' Loading runs in the background, so the test polls BusyOperations for up to 20
            ' seconds instead of awaiting a task. It fails if the count never reaches zero.
            Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.BusyOperations = 0, 20000))

            For Each wishDay In days
                viewModel.HandleSelectedDayChanged(wishDay)
                ' After each day change the test waits until loading has finished and the list
                ' holds exactly one item for that day, which shows that each day lists only its
                ' own wish.
                Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.BusyOperations = 0 AndAlso viewModel.Items.Count = 1 AndAlso viewModel.Items(0).Day = wishDay, 20000))
                Assert.Equal(("Lina", "F"), (viewModel.Items(0).EmployeeNickname, viewModel.Items(0).WishtypeShortname))
            Next
        End Sub

        <Fact>
        Public Sub AnEmploymentKeepsTheFiguresOfTwoYears()
            Dim repository As New AnualDataRepository(Contexts.ContextFactory)
            ' Two rows of the same employment in different years. Reading back ordered by year
            ' makes the result independent of insertion order, and the holidays 24 and 26 come
            ' back as doubles.
            repository.Add(New AnualData With {.EmploymentUID = _employment.BeschäftigungUID, .Year = 2031, .AnualHolidays = 24})
            repository.Add(New AnualData With {.EmploymentUID = _employment.BeschäftigungUID, .Year = 2032, .AnualHolidays = 26})
            repository.SaveChanges()

            Dim stored = New AnualDataRepository(Contexts.ContextFactory).GetEmploymentAnualDatas(_employment.BeschäftigungUID)
            Assert.Equal({(2031, 24.0), (2032, 26.0)}, stored.Select(Function(x) (x.Year, x.AnualHolidays)).OrderBy(Function(x) x.Year))
        End Sub

        <Fact>
        Public Sub AnEmploymentIsAMemberOfTwoTeams()
            ' The employee is stored so that the member's employment name can be resolved. No team
            ' rows are stored; the two team ids exist only on the member rows.
            Store(_employee, _employment)
            Dim teams = {Guid.NewGuid(), Guid.NewGuid()}
            Dim repository As New TeamMemberRepository(Contexts.ContextFactory)
            For Each team In teams
                repository.Add(New TeamMember With {.TeamId = team, .EmploymentId = _employment.BeschäftigungUID})
            Next
            repository.SaveChanges()

            For Each team In teams
                ' Each team, read through a fresh repository, lists exactly the one membership, so
                ' one employment keeps a separate row per team.
                Assert.Equal("Lina", New TeamMemberRepository(Contexts.ContextFactory).GetTeamMembers(team).Single().EmploymentName)
            Next
        End Sub

        <Fact>
        Public Sub TheBalanceCountsEachOfTwoEqualizations()
            ' The start of the time account is set before storing, so both equalizations fall
            ' after it.
            _employment.ZeitkontoVon = #2031-01-01#
            Store(_employment,
                  New ADR_ZeitkontoAusgleiche With {.AusgleichUID = Guid.NewGuid(), .BeschäftigungUID = _employment.BeschäftigungUID, .Datum = #2031-03-10#, .Stunden = 3},
                  New ADR_ZeitkontoAusgleiche With {.AusgleichUID = Guid.NewGuid(), .BeschäftigungUID = _employment.BeschäftigungUID, .Datum = #2031-03-20#, .Stunden = 5})

            ' The March period covers both equalizations, so their hours add up in the delta: 3 +
            ' 5 = 8.
            Dim saldo = New Repositories.TimeAccounts.TimeAccountsRepository(Contexts.ContextFactory).GetBalanceSaldo({_employment.BeschäftigungUID}, #2031-03-01#, #2031-03-31#)
            Assert.Equal(8.0, saldo(_employment.BeschäftigungUID).StundenDelta)
        End Sub
    End Class
End Namespace
