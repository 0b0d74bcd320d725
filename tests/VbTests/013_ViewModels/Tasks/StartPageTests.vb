Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Solrotro
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.Calendar
Imports VbTests.DataTests
Imports Xunit

Public Class StartPageTests

    <Fact>
    Public Async Function StartPage_CountsTheUsersCompletedAndWorkingTasksByTheirStoredStates() As Task
        Dim services As New SignedIn()
        ' Creates one task state row per internal value, each carrying that value as InternerWert
        ' and its name as Bezeichnung.
        Dim states = {AufgabenStatusInternals.Fertig, AufgabenStatusInternals.InArbeit, AufgabenStatusInternals.Wartend}.
            Select(Function(s) New Statuswerte With {.StatusUID = Guid.NewGuid(), .Typ = StatuswerteTypen.Task, .Bezeichnung = s.ToString(), .InternerWert = s}).ToList()
        ' Creates one task per state, all assigned to the signed-in employment.
        Dim tasks = states.Select(Function(s) New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = s.Bezeichnung, .Art = TaskArten.Task, .ErstelltAm = Date.Now,
                                                              .BearbeiterUID = services.Employment, .StatusUID = s.StatusUID}).ToList()
        ' The state ids are kept so the cleanup can find exactly these rows.
        Dim stateIds = states.Select(Function(s) s.StatusUID).ToList()
        Store(states.Cast(Of Object).Concat(tasks).ToArray())
        ' The finally block removes the stored rows even when an assertion fails: tasks by their
        ' assigned employment, states by the kept ids.
        Try
            Dim unitOfWork As New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
            Dim factory = New InterfaceFake(Of ISolrotroViewModelsFactory)().Answer("GetCalendarViewModel", Function(args) New CalendarViewModel(unitOfWork, services)).Instance
            Dim page As New SolroTroStartPageViewModel(unitOfWork, factory, services)

            Await page.InitializeAsync()

            ' Fertig is expected to count as completed, and both InArbeit and Wartend as working.
            Assert.Equal(1, page.CompletedTasksCount)
            Assert.Equal(2, page.WorkingTasksCount)
        Finally
            RemoveRows(Function(c) c.TasksSet, Function(x) x.BearbeiterUID = services.Employment)
            RemoveRows(Function(c) c.StatuswerteSet, Function(x) stateIds.Contains(x.StatusUID))
        End Try
    End Function

End Class
