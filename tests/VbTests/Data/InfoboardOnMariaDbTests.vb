Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DataTests
    ''' <summary>The infoboard's tasks through its unit of work and InfoboardViewModel, on MariaDB.</summary>
    Public Class InfoboardOnMariaDbTests
        ''' <summary>
        ''' Stores three task states (in progress, done, cancelled) and one task in each, all under
        ''' a fresh business and department, then loads InfoboardViewModel through
        ''' InfoboardUnitOfWork. By default only the in-progress task is expected, carrying its
        ''' state's name and internal value. After ShowDoneTasks is set, all three are expected to
        ''' appear.
        ''' </summary>
        <Fact>
        Public Sub InfoboardShowsEachTasksStateAndHidesDoneAndCancelledTasksUnlessAsked()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid()
            ' Each state's Bezeichnung is its enum name, which is why the shown StateName is
            ' compared with "InArbeit".
            Dim states = {AufgabenStatusInternals.InArbeit, AufgabenStatusInternals.Done, AufgabenStatusInternals.Cancelled}.
                Select(Function(s) New Statuswerte With {.StatusUID = Guid.NewGuid(), .Typ = StatuswerteTypen.Task, .Bezeichnung = s.ToString(), .InternerWert = s}).ToList()
            Dim tasks = states.Select(Function(s) New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Aufgabe " & s.Bezeichnung, .Art = TaskArten.Task, .ErstelltAm = Date.Now,
                                                                   .BetriebUID = business, .AbteilungUID = department, .StatusUID = s.StatusUID}).ToList()
            Dim stateIds = states.Select(Function(s) s.StatusUID).ToList()
            ' Cast(Of Object) lets states and tasks, which have different types, go to Store as
            ' one array.
            Store(states.Cast(Of Object).Concat(tasks).ToArray())
            Try
                Dim viewModel As New ViewModels.Infoboard.InfoboardViewModel(New Repositories.Infoboard.InfoboardUnitOfWork(Contexts.ContextFactory), New Rethrowing(), Nothing,
                                                                             {business}, {department}, Nothing, PlanStatus.Vorschlag, 0)
                viewModel.LoadDataAsync().Wait()
                Dim shown = viewModel.Tasks.Single()
                Assert.Equal("InArbeit", shown.StateName)
                Assert.Equal(AufgabenStatusInternals.InArbeit, shown.StateInternal)

                viewModel.ShowDoneTasks = True
                ' SpinUntil polls for up to 10 000 ms, so the list does not have to be filled by
                ' the time the ShowDoneTasks setter returns.
                Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Tasks.Count = 3, 10000))
            Finally
                RemoveRows(Function(c) c.TasksSet, Function(x) x.BetriebUID = business)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) stateIds.Contains(x.StatusUID))
            End Try
        End Sub
    End Class
End Namespace
