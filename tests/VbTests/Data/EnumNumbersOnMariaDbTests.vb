Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' 007's enums written for this project, stored through them and read by the first commit's
    ''' code that compares the same columns with plain numbers, on MariaDB.
    ''' </summary>
    Public Class EnumNumbersOnMariaDbTests
        ''' <summary>
        ''' Checks that values stored through enum-typed properties are read as intended by other
        ''' code that queries the same columns. The cases are employment status, login code scope,
        ''' absence status, feed recipients, contact kinds, customer states, trips in the calendar
        ''' and user settings. Each test writes what it needs, some rows straight into tables and
        ''' some through repositories or view models. It reads the data back through a different
        ''' repository, view model or command, and removes its rows in a Finally block.
        ''' </summary>
        <Fact>
        Public Sub AnEmploymentSavedAsActiveByTheAdministrationIsEmployedOnADayWithinVonBis()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid()
            Dim administration As New Repositories.EmployeesAdministration.Employment.EmploymentRepository(Contexts.ContextFactory)
            ' The status is Aktiv and the span covers all of 2031, so 2031-06-01 lies inside it.
            ' DefaultCompanyUID and DefaultDepartmentUID carry the ids the search filters on.
            Dim employment As New Models.EmployeesAdministration.Employment.Employment With {.EmploymentUID = Guid.NewGuid(), .EmployeeUID = Guid.NewGuid(), .Title = "Service",
                .Status = Beschäftigungsstatus.Aktiv, .EmploymentBegin = #2031-01-01#, .EmploymentEnd = #2031-12-31#, .DefaultCompanyUID = business, .DefaultDepartmentUID = department}
            Dim employee As New ADR With {.MitarbeiterUID = employment.EmployeeUID, .Name = "Ost", .Vorname = "Jana", .Rufname = "Jana"}
            Store(employee)
            administration.Add(employment)
            administration.SaveChanges()
            Try
                ' The search is given the business and department lists and the day 2031-06-01,
                ' and must return this employment and no other.
                Dim employed = New Repositories.Employees.EmploymentsRepository(Contexts.ContextFactory).GetEmployments({business}, {department}, #2031-06-01#, Nothing)
                Assert.Equal({employment.EmploymentUID}, employed.Select(Function(e) e.EmploymentUID))
            Finally
                ' Cleanup matches on StammbetriebUID, the column this test expects
                ' DefaultCompanyUID to be stored in.
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.StammbetriebUID = business)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
            End Try
        End Sub

        <Fact>
        Public Sub ALoginCodeSavedForTheWebsiteIsTheEmployeePortalsWebLogin()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Ost", .Vorname = "Jana", .Rufname = "Jana"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Store(employee, employment)
            Dim administration As New Repositories.Employees.EmployeesUnitOfWork(Contexts.ContextFactory)
            ' The code is saved through the administration's unit of work with the Webseite scope.
            ' The portal is expected to read that same row as the employment's website password.
            administration.LoginCodes.Add(New Models.Employees.LoginCode With {.Id = Guid.NewGuid(), .EmploymentId = employment.BeschäftigungUID, .IsActive = True,
                                                                              .LoginName = "jost", .LoginCode = "4711", .Type = LoginCodeGültigkeitsbereiche.Webseite})
            administration.SaveChanges()
            Try
                Dim portal As New Repositories.EmployeePortal.EmployeePortalUnitOfWork(Contexts.ContextFactory)
                Assert.Equal("4711", portal.Employments.GetEmployment(employment.BeschäftigungUID).WebsitePassword)
            Finally
                RemoveRows(Function(c) c.ADR_LoginCodesSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
            End Try
        End Sub

        <Fact>
        Public Sub ApprovedVacationDaysCountAsTaken()
            Dim employment = Guid.NewGuid()
            Dim vacation As New FST_Fehlgründe With {.FehlgrundUID = Guid.NewGuid(), .Typ = FehlgrundTyp.Urlaub, .Fehltag = 1, .Zeitkontofaktor = 1}
            ' Select with an index gives the four absences consecutive single days from 2031-07-07
            ' to 2031-07-10. The first three are Genehmigt and the last is only Angefragt.
            Dim absences = {FehlzeitenStatus.Genehmigt, FehlzeitenStatus.Genehmigt, FehlzeitenStatus.Genehmigt, FehlzeitenStatus.Angefragt}.
                Select(Function(s, i) New ADR_Fehlzeiten With {.FehlzeitUID = Guid.NewGuid(), .BeschäftigungUID = employment, .FehlgrundUID = vacation.FehlgrundUID,
                                                               .StartDatum = #2031-07-07#.AddDays(i), .EndeDatum = #2031-07-07#.AddDays(i), .Status = s})
            Store(New Object() {vacation}.Concat(absences).ToArray())
            Try
                ' The expected 3.0 equals the three approved days, so the requested day must not
                ' add to it.
                Dim summary = New Global.DatabaseCommands.Employees.GetEmployeeVacationSummaryCommand(Contexts.ContextFactory).GetYearVacationSummary(employment, 2031)
                Assert.Equal(3.0, summary.TakenDays)
            Finally
                RemoveRows(Function(c) c.ADR_FehlzeitenSet, Function(x) x.BeschäftigungUID = employment)
                RemoveRows(Function(c) c.FST_FehlgründeSet, Function(x) x.FehlgrundUID = vacation.FehlgrundUID)
            End Try
        End Sub

        <Fact>
        Public Sub AStoredFeedToATeamShowsInTheTeamsGroup()
            Dim services As New SignedIn()
            Dim team As New FST_Teams With {.TeamUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            ' The feed's creator is the signed-in employment the view model is built with.
            Dim feed As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Neue Karte", .Art = 30, .ErstellerUID = services.Employment, .ErstelltAm = Date.Now}
            ' The Empfänger row makes the team the feed's recipient, which is what should place
            ' the feed under that team.
            Store(team, feed, New Empfänger With {.ZuweisungUID = Guid.NewGuid(), .LinkType = EmpfängerLinkTypen.Feed, .LinkUID = feed.TaskUID, .EmpfängerTyp = EmpfängerTypen.Team, .EmpfängerUID = team.TeamUID})
            Try
                Dim viewModel As New ViewModels.Solrotro.SolrotroFeedsViewModel(New Repositories.Solrotro.SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), services.Employment, New Rethrowing())
                viewModel.LoadFeedsAsync().Wait()
                ' Single fails unless exactly one team group is offered, and selecting that group
                ' fills Feeds.
                viewModel.SelectedFeedGroup = viewModel.FeedsByTeam.Single()
                Assert.Equal({feed.TaskUID}, viewModel.Feeds.Select(Function(f) f.FeedUID))
            Finally
                RemoveRows(Function(c) c.EmpfängerSet, Function(x) x.LinkUID = feed.TaskUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = feed.TaskUID)
                RemoveRows(Function(c) c.FST_TeamsSet, Function(x) x.TeamUID = team.TeamUID)
            End Try
        End Sub

        <Fact>
        Public Sub AContactPartnersMailSavedAsMailFindsItsCustomer()
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Schreinerei Holm"}
            Dim partner As New Ansprechpartner With {.AnsprechpartnerUID = Guid.NewGuid(), .KundeUID = customer.KundeUID, .Nachname = "Holm"}
            ' A Guid in the mail address keeps it from matching rows left by other runs.
            Dim mail = Guid.NewGuid().ToString("N") & "@holm.example"
            Store(customer, partner)
            Try
                Dim ways As New Repositories.CustomerManagement.CustomerContactWaysRepository(Contexts.ContextFactory)
                ' The contact way belongs to the partner, not the customer, so the customer can
                ' only be found through the partner's KundeUID.
                ways.Add(New Models.CustomerManagement.ContactWay With {.ContactWayUID = Guid.NewGuid(), .ContactUID = partner.AnsprechpartnerUID, .ContactAddress = mail, .Type = KontaktTypen.Mail})
                ways.SaveChanges()
                Assert.Equal({customer.KundeUID}, New Repositories.CustomerManagement.CustomersRepository(Contexts.ContextFactory).GetCustomersByEmail(mail).Select(Function(c) c.CustomerUID))
            Finally
                ' The contact way saved through the repository is expected in
                ' AnsprechpartnerKontakte, where it is removed before the partner and the
                ' customer.
                RemoveRows(Function(c) c.AnsprechpartnerKontakteSet, Function(x) x.AnsprechpartnerUID = partner.AnsprechpartnerUID)
                RemoveRows(Function(c) c.AnsprechpartnerSet, Function(x) x.AnsprechpartnerUID = partner.AnsprechpartnerUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID)
            End Try
        End Sub

        <Fact>
        Public Sub TheCustomerStatesTheInvoiceImportStoresAreNamed()
            Dim offered = New Statuswerte().GetInternalValues(StatuswerteTypen.Kunde)
            ' Both named pairs must be among the values offered for customer states.
            Assert.Contains(New KeyValuePair(Of Integer, String)(20, "Aktuell"), offered)
            Assert.Contains(New KeyValuePair(Of Integer, String)(30, "Nicht aktuell"), offered)
        End Sub

        <Fact>
        Public Sub ATripShownInTheCalendarIsAmongTheMeetingsCalendarTrips()
            Dim meeting = Guid.NewGuid(), employment = Guid.NewGuid()
            ' The trip is linked to the meeting by LinkTyp and LinkUID and is marked to be shown
            ' in the calendar.
            Dim trip As New Models.ServiceTrips.ServiceTrip With {.TripUID = Guid.NewGuid(), .Name = "Fahrt zum Kunden", .LinkTyp = DienstfahrtLinkTypen.Meeting, .LinkUID = meeting,
                                                                  .DisplayInCalendar = DienstfahrtInKalenderAnzeigen.Anzeigen}
            Dim trips As New Repositories.ServiceTrips.ServiceTripUnitOfWork(Contexts.ContextFactory)
            trips.ServiceTrips.Add(trip)
            trips.SaveChanges()
            ' The participant row is stored after the trip has been saved, and it ties the trip to
            ' the employment the lookup is made for.
            Store(New DienstfahrtTeilnehmer With {.TeilnehmerUID = Guid.NewGuid(), .FahrtUID = trip.TripUID, .BeschäftigungUID = employment})
            Try
                Dim shown = New Repositories.ServiceTrips.ServiceTripUnitOfWork(Contexts.ContextFactory).ServiceTrips.GetMeetingCalendarServiceTrips({meeting}, employment)
                Assert.Equal({trip.TripUID}, shown.Select(Function(t) t.TripUID))
            Finally
                RemoveRows(Function(c) c.DienstfahrtTeilnehmerSet, Function(x) x.FahrtUID = trip.TripUID)
                RemoveRows(Function(c) c.DienstfahrtenSet, Function(x) x.FahrtUID = trip.TripUID)
            End Try
        End Sub

        <Fact>
        Public Sub AUsersSavedOptionsAreAmongTheUsersSettings()
            Dim user = Guid.NewGuid()
            Store(New FST_Benutzer With {.BenutzerUID = user, .Rufname = "Jana"})
            Dim options As New ViewModels.Users.UserOptionsViewModel(Contexts.ContextFactory, New Rethrowing(), Nothing, Nothing, Nothing)
            ' Loading and then saving without any change is expected to write the user's options
            ' setting.
            options.LoadOptionsAsync(user).Wait()
            options.SaveChangesAsync().Wait()
            Try
                ' The setting is looked up by the user link type, the user's id and setting type
                ' 2. Its value is expected to contain the user's id as text.
                Dim setting = New Repositories.Common.SettingsRepository(Contexts.ContextFactory).GetSetting(EinstellungenLinkTypen.Benutzer, user, CType(2, Einstellungstypen))
                Assert.Contains(user.ToString(), setting.Value)
            Finally
                RemoveRows(Function(c) c.EinstellungenSet, Function(x) x.LinkUID = user)
                RemoveRows(Function(c) c.FST_BenutzerSet, Function(x) x.BenutzerUID = user)
            End Try
        End Sub
    End Class
End Namespace
