Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Solrotro
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports Xunit

Namespace DataTests
    ''' <summary>Solrotro's sprints page and the Me page's times on MariaDB.</summary>
    Public Class SprintsAndMyTimesTests
        ''' <summary>
        ''' Stores an employee with the given nickname and one employment, and returns the
        ''' employment's ID, which the sprint rows and absences refer to.
        ''' </summary>
        Private Shared Function StoreEmployment(nickname As String) As Guid
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = nickname}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Store(employee, employment)
            Return employment.BeschäftigungUID
        End Function

        ''' <summary>A running sprint led by leader, with member as its other participant.</summary>
        Private Shared Function OpenSprintsPage(leader As Guid, member As Guid) As SolroTroSprintsViewModel
            ' The sprint started three days ago and ends in ten, so today lies inside it.
            Dim sprint As New Sprints With {.SprintUID = Guid.NewGuid(), .Bezeichnung = "KW 12", .Status = SprintStatuswerte.Gestartet,
                                            .StartGeplant = Date.Today.AddDays(-3), .EndeGeplant = Date.Today.AddDays(10)}
            ' The leader and the member become the sprint's two participants.
            Store(sprint,
                  New Sprintteilnehmer With {.TeilnehmerUID = Guid.NewGuid(), .SprintUID = sprint.SprintUID, .BeschäftigungUID = leader, .Typ = SprintTeilnehmerTypen.Leiter},
                  New Sprintteilnehmer With {.TeilnehmerUID = Guid.NewGuid(), .SprintUID = sprint.SprintUID, .BeschäftigungUID = member, .Typ = SprintTeilnehmerTypen.Mitarbeiter, .SortId = 1})
            ' The page is opened as the leader's employment.
            Dim page As New SolroTroSprintsViewModel(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), leader, enumNamesService:=New GermanEnumNamesService())
            ' Wait blocks until initialization ends, so callers get a loaded page.
            page.InitializeAsync().Wait()
            Return page
        End Function

        <Fact>
        Public Sub SprintsPageListsTheParticipantsOfItsSprintAsResources()
            Dim page = OpenSprintsPage(StoreEmployment("Anna"), StoreEmployment("Ben"))

            ' Resources with a non-empty ParentId are the participants; sorting makes the check
            ' order-free.
            Assert.Equal({"Anna", "Ben"}, page.Resources.Where(Function(r) r.ParentId <> Guid.Empty).Select(Function(r) r.Name).OrderBy(Function(n) n))
            ' Participants may still be filling after initialization, so the test polls for up to
            ' 10 seconds; SpinUntil returns False on timeout and the assertion fails.
            Assert.True(Threading.SpinWait.SpinUntil(Function() page.Participants.Count = 2, 10000))
            ' The member, stored with type Mitarbeiter, reports the nickname of its employee.
            Assert.Equal("Ben", page.Participants.Single(Function(p) p.Typ = SprintTeilnehmerTypen.Mitarbeiter).EmploymentName)
        End Sub

        <Fact>
        Public Sub ASortIdWithNoParticipantSelectedIsIgnored()
            Dim page As New SolroTroSprintsViewModel(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), Guid.NewGuid(), enumNamesService:=New GermanEnumNamesService())
            ' No participant is selected on a new page, so the assignment is dropped and
            ' ParticipantSortId stays 0.
            page.ParticipantSortId = 3
            Assert.Equal(0, page.ParticipantSortId)
        End Sub

        <Fact>
        Public Sub ACategoryPickedWithNoSprintSelectedIsIgnored()
            ' The fake picker always answers with a new category and group.
            Dim picker = New InterfaceFake(Of ViewModels.Common.Commands.ISelectCategoryGroupCommand)().Answer("GetCategoryAndGroup", Function(a) Tuple.Create(New Models.Common.Category(), New Models.Common.Group()))
            Dim page As New SolroTroSprintsViewModel(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), Guid.NewGuid(), enumNamesService:=New GermanEnumNamesService(), selectCategoryGroupCommand:=picker.Instance)
            ' Even with a picked category and group, no sprint is selected, so the page records no
            ' change.
            page.SelectCategoryGroup()
            Assert.False(page.HasChanges)
        End Sub

        ''' <summary>
        ''' Two one-day absences on following days, one approved and one requested, are shown as one
        ''' range covering both days.
        ''' </summary>
        <Fact>
        Public Sub SprintsPageShowsTheAbsencesOfEveryStateAsOneRange()
            Dim member = StoreEmployment("Ben")
            Dim reason As New FST_Fehlgründe With {.FehlgrundUID = Guid.NewGuid(), .Bezeichnung = "Urlaub", .Kürzel = "U", .Fehltag = 1}
            Store(reason,
                  New ADR_Fehlzeiten With {.FehlzeitUID = Guid.NewGuid(), .BeschäftigungUID = member, .FehlgrundUID = reason.FehlgrundUID, .StartDatum = Date.Today.AddDays(1), .EndeDatum = Date.Today.AddDays(1), .Status = FehlzeitenStatus.Genehmigt},
                  New ADR_Fehlzeiten With {.FehlzeitUID = Guid.NewGuid(), .BeschäftigungUID = member, .FehlgrundUID = reason.FehlgrundUID, .StartDatum = Date.Today.AddDays(2), .EndeDatum = Date.Today.AddDays(2), .Status = FehlzeitenStatus.Angefragt})

            ' The page is opened after the absences are stored, so initialization loads them.
            Dim range = OpenSprintsPage(StoreEmployment("Anna"), member).Absences.Single()

            ' The range belongs to the member, not the leader.
            Assert.Equal(member, range.EmploymentUID)
            Assert.Equal(Date.Today.AddDays(1), range.StartDate)
            Assert.Equal(Date.Today.AddDays(2), range.EndDate)
        End Sub

        <Fact>
        Public Sub MyTimesListsEveryDayOfTheMonthWithItsWorkedHours()
            Dim services As New SignedIn()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Sommer"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Theke", .Kürzel = "TH"}
            ' The employment takes the signed-in Employment ID, which the times page reads from
            ' the services.
            Store(employee, workplace, New ADR_Beschäftigungen With {.BeschäftigungUID = services.Employment, .MitarbeiterUID = employee.MitarbeiterUID},
                  New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = services.Employment, .ArbeitsplatzUID = workplace.ArbeitsplatzUID, .Buchungsdatum = Date.Today, .ErfasstVon = Date.Today.AddHours(8),
                                           .GerundetVon = Date.Today.AddHours(8), .GerundetBis = Date.Today.AddHours(16), .GerundetStd = 8, .Pausendauer = 0.5, .Status = ZeitenStatusEinsatz.Erfasst})

            Dim times As New ViewModels.Solrotro.[Me].MyTimesViewModel(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), services)
            ' Wait blocks until the month's days are loaded.
            times.InitializeAsync().Wait()

            ' One item for each day of the current month, so a 30-day month gives 30 items.
            Assert.Equal(Date.DaysInMonth(Date.Today.Year, Date.Today.Month), times.Items.Count)
            ' 8 rounded hours minus the 0.5 break gives 7.5.
            Assert.Equal(7.5, times.Items.Single(Function(d) d.Day = Date.Today).WorkedHours)
        End Sub
    End Class
End Namespace
