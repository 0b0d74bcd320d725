Imports Lorvator.DataModels.HumanResources
Imports Models.WorktimesStamping
Imports Repositories.WorktimesStamping
Imports ViewModels.ProjectTimes
Imports VbTests.DataTests.MariaDb
Imports Xunit

Namespace ViewModelsProjectTimes
    ''' <summary>The signed-in employment's project times through 012's times unit of work on MariaDB.</summary>
    Public Class ProjectTimesViewModelTests
        <Fact>
        Public Async Function NoteOfTheSelectedTimeIsSavedAndADeletedTimeIsGone() As Task
            ' SignedIn supplies the employment the time is stamped for, read back by and cleaned
            ' up by.
            Dim services As New SignedIn()
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Markt"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Versand"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Lager", .Kürzel = "LA", .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID}
            ' The business, department and workplace are stored first because the stamped time
            ' refers to the workplace.
            Store(business, department, workplace)
            Try
                ' Stamps 08:00 today through a separate unit of work, so the view model has to
                ' load the time from the database.
                Dim time = New TimesUnitOfWork(Contexts.ContextFactory).Stamping.StampNewTime(
                    New WorktimeAssignmentPreset With {.EmploymentUID = services.Employment, .WorkplaceUID = workplace.ArbeitsplatzUID}, Date.Today.AddHours(8))
                Dim viewModel As New ProjectTimesViewModel(New TimesUnitOfWork(Contexts.ContextFactory), services)
                Await viewModel.InitializeAsync()
                ' With one time stamped for the day, initialising selects that time.
                Assert.Equal(time.TimeUID, viewModel.SelectedWorktime.TimeUID)

                ' The note is set on the view model and reaches the database only through the
                ' SaveAsync that follows.
                viewModel.TimeNote = "Inventur"
                Await viewModel.SaveAsync()
                ' StoredTimes reads with its own unit of work, so this checks the database and not
                ' the view model's state.
                Assert.Equal("Inventur", StoredTimes(services.Employment).Single().Note)

                ' Deleting alone is not enough; the row is removed only by the save that follows.
                Await viewModel.DeleteWorktimeAsync()
                Await viewModel.SaveAsync()
                Assert.Empty(viewModel.Worktimes)
                Assert.Empty(StoredTimes(services.Employment))
            Finally
                ' Rows go in dependency order: the times first, then the workplace, then the
                ' business and the department it points to.
                RemoveRows(Function(c) c.ADR_ZeitenSet, Function(x) x.BeschäftigungUID = services.Employment)
                RemoveRows(Function(c) c.FST_ArbeitsplätzeSet, Function(x) x.ArbeitsplatzUID = workplace.ArbeitsplatzUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
            End Try
        End Function

        ''' <summary>
        ''' Returns today's times for the employment through a new unit of work on each call, kept
        ''' separate from the view model's.
        ''' </summary>
        Private Shared Function StoredTimes(employmentId As Guid) As IList(Of Worktime)
            Return New TimesUnitOfWork(Contexts.ContextFactory).Stamping.GetEmploymentTimes(employmentId, Date.Today, Date.Today.AddDays(1))
        End Function
    End Class
End Namespace
