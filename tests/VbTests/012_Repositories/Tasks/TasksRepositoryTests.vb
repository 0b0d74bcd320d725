Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>
    ''' TaskManagement.TasksRepository on the suite's MariaDB, saved through the shared context as
    ''' the units of work save it.
    ''' </summary>
    Public Class TasksRepositoryTests
        ''' <summary>
        ''' Each call opens a new Entities on the suite's test connection string, so every
        ''' repository and context here reads the same database.
        ''' </summary>
        Private Shared ReadOnly ContextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())

        ''' <summary>
        ''' Writes the repository's pending adds, edits and deletes into one context and commits
        ''' them there. ClearChanges runs only after the commit, so a failed save keeps the pending
        ''' list, and a later Save does not replay what was already stored.
        ''' </summary>
        Private Shared Sub Save(tasks As TaskManagement.TasksRepository)
            Using context = New DataComponentContextFactory(ContextFactory, Nothing).CreateContext()
                tasks.SaveChanges(context)
                context.EntitiesContext.SaveChanges()
            End Using
            tasks.ClearChanges()
        End Sub

        <Fact>
        Public Sub ATaskAndItsChildAreSavedReadBackAndDeleted()
            Dim tasks As New TaskManagement.TasksRepository(ContextFactory)
            Dim parent As New Models.TaskManagement.TaskData With {.Name = "Angebot schreiben", .Kind = TaskArten.Task, .Day = #2031-05-04#, .FactoryUID = Guid.NewGuid(), .DepartmentUID = Guid.NewGuid(), .ProjectUID = Guid.NewGuid(), .CreatorUID = Guid.NewGuid()}
            ' Runs before the child is built, because the child copies parent.TaskUID as its
            ' ParentUID.
            tasks.SetNewTaskInformation(parent)
            Dim child As New Models.TaskManagement.TaskData With {.TaskUID = Guid.NewGuid(), .ParentUID = parent.TaskUID, .Name = "Preise klären", .FactoryUID = parent.FactoryUID, .DepartmentUID = parent.DepartmentUID, .ProjectUID = parent.ProjectUID, .CreatorUID = parent.CreatorUID}
            tasks.Add(parent)
            tasks.Add(child)
            Save(tasks)

            ' A fresh repository has nothing pending, so these reads can only come from the
            ' committed rows.
            Dim again As New TaskManagement.TasksRepository(ContextFactory)
            Dim loaded = again.GetTask(parent.TaskUID)
            Assert.Equal("Angebot schreiben", loaded.Name)
            Assert.Equal(#2031-05-04#, loaded.Day.Value)
            Assert.Equal(TaskArten.Task, loaded.Kind)
            Assert.Equal({"Preise klären"}, again.GetChildTasks(parent.TaskUID).Select(Function(t) t.Name).ToArray())

            ' An unsaved edit is read back in place of the stored row.
            loaded.Name = "Angebot senden"
            ' Registers the edit as pending without saving it.
            again.MarkAsChanged(loaded)
            Assert.Equal("Angebot senden", again.GetTask(parent.TaskUID).Name)

            ' The child is fetched through the same repository so both deletes are pending in one
            ' unit and go out in the single Save below.
            again.Delete(loaded)
            again.Delete(again.GetTask(child.TaskUID))
            Save(again)
            ' A third repository with nothing pending confirms that neither row is left in the
            ' database.
            Assert.Empty(New TaskManagement.TasksRepository(ContextFactory).GetTasks({parent.TaskUID, child.TaskUID}))
        End Sub
    End Class
End Namespace
