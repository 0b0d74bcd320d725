Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Solrotro
Imports Xunit

Namespace DataTests
    ''' <summary>Solrotro's customer project tasks on MariaDB.</summary>
    Public Class SolrotroTests
        <Fact>
        Public Sub ProjectTasksAreListedWithStateAndSubtasksHiddenOnesOnlyById()
            Dim projectId = Guid.NewGuid()
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "In Arbeit", .Kürzel = "IA", .SortId = 3, .InternerWert = AufgabenStatusInternals.InArbeit}
            Dim root As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Kasse", .Art = TaskArten.Task, .KundenprojektUID = projectId, .StatusUID = state.StatusUID, .Prio = 2, .ErstelltAm = Date.Now}
            Dim subTask As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Drucker", .Art = TaskArten.Task, .KundenprojektUID = projectId, .ParentTaskUID = root.TaskUID, .ErstelltAm = Date.Now}
            Dim hidden As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Alt", .Art = TaskArten.Task, .KundenprojektUID = projectId, .Anzeigestatus = TaskAnzeigeStatus.Storniert, .ErstelltAm = Date.Now}
            Store(state, root, subTask, hidden)

            Dim tasks As New CustomerProjectTasksRepository(Contexts.ContextFactory)
            Dim listed = tasks.GetTasks({projectId}).ToList()
            Assert.Equal({"Kasse", "Drucker"}, listed.OrderBy(Function(t) t.InternalSort).Select(Function(t) t.Name))
            Dim rootData = listed.Single(Function(t) t.TaskUID = root.TaskUID)
            Assert.Equal("In Arbeit", rootData.StateName)
            Assert.Equal(1, rootData.SubTasksCountTotal)
            Assert.Equal("Kasse", listed.Single(Function(t) t.TaskUID = subTask.TaskUID).ParentTaskName)
            Assert.Equal({"Kasse"}, tasks.GetTasks({projectId}, loadSubTasks:=False).Select(Function(t) t.Name))
            Assert.Equal("Alt", tasks.GetTask(hidden.TaskUID, internalSort:=7).Name)

            rootData.Name = "Kasse tauschen"
            tasks.MarkAsChanged(rootData)
            tasks.SaveChanges()
            Assert.Equal("Kasse tauschen", New CustomerProjectTasksRepository(Contexts.ContextFactory).GetTask(root.TaskUID).Name)
        End Sub
    End Class
End Namespace
