Imports Models.TaskManagement.Tags
Imports Repositories.TaskManagement
Imports Xunit

Namespace DataTests
    ''' <summary>Tags and their assignment to tasks through TaskTagsRepository and TagsViewModel, on MariaDB.</summary>
    Public Class TaskTagsTests
        ''' <summary>The page that holds the tags view model and saves its repository.</summary>
        Private Class SavingPage
            Implements ViewModels.IAutoSaveListener
            ''' <summary>
            ''' Set by the test to the very repository the tags view model works on. SaveChanges
            ''' then writes that view model's pending changes.
            ''' </summary>
            Public Repository As ITagsRepository
            ''' <summary>
            ''' The view model calls this through IAutoSaveListener once it is added as a listener.
            ''' </summary>
            Public Sub SaveChanges() Implements ViewModels.IAutoSaveListener.SaveChanges
                Repository.SaveChanges()
            End Sub
        End Class

        ''' <summary>
        ''' Stores two tags assigned to one task and lists them through TagsViewModel. Removing the
        ''' first must be saved through the listener, so a fresh repository reads only "Kunde".
        ''' </summary>
        <Fact>
        Public Sub TagsViewModelListsATasksTagsAndSavesTheRemovalOfOne()
            Dim taskId = Guid.NewGuid()
            Dim urgent As New Tag With {.Id = Guid.NewGuid(), .Titel = "Dringend", .SortId = 1}
            Dim customer As New Tag With {.Id = Guid.NewGuid(), .Titel = "Kunde", .SortId = 2}
            ' Both tags and both assignments are written by the single SaveChanges below.
            Dim tags As New TaskTagsRepository(Contexts.ContextFactory)
            tags.Add(urgent)
            tags.Add(customer)
            tags.AddTaskTag(urgent, taskId)
            tags.AddTaskTag(customer, taskId)
            tags.SaveChanges()
            Try
                ' A new repository is used so that the view model loads from the database and not
                ' from the writer's cache.
                Dim repository As New TaskTagsRepository(Contexts.ContextFactory)
                Dim viewModel As New ViewModels.TaskManagement.Tags.TagsViewModel(repository)
                viewModel.AddListener(New SavingPage With {.Repository = repository})
                ' LoadTags returns a task; Wait blocks until the tags are loaded before they are
                ' compared.
                viewModel.LoadTags(taskId).Wait()
                ' The expected order is "Dringend" (SortId 1) before "Kunde" (SortId 2).
                Assert.Equal({"Dringend", "Kunde"}, viewModel.Tags.Select(Function(t) t.Titel))

                viewModel.SelectedTag = viewModel.Tags.First()
                ' No one else saves here. The removal reaches the database only if the view model
                ' calls the listener's SaveChanges.
                viewModel.RemoveSelectedTag()
                Assert.Equal({"Kunde"}, New TaskTagsRepository(Contexts.ContextFactory).GetTaskTags(taskId).Select(Function(t) t.Titel))
            Finally
                RemoveRows(Function(c) c.TaskTagsSet, Function(x) x.TaskUID = taskId)
                RemoveRows(Function(c) c.TagsSet, Function(x) x.TagUID = urgent.Id OrElse x.TagUID = customer.Id)
            End Try
        End Sub

        ''' <summary>
        ''' Marks a stored tag as deleted and checks that GetTags lists it only when asked for with
        ''' True. Deleting the tag outright must then leave neither the tag nor its task assignment.
        ''' </summary>
        <Fact>
        Public Sub CancelledTagIsListedOnlyWhenAskedAndADeletedTagLeavesItsTasks()
            Dim taskId = Guid.NewGuid()
            Dim tag As New Tag With {.Id = Guid.NewGuid(), .Titel = "Alt", .Shortname = "A"}
            Dim tags As New TaskTagsRepository(Contexts.ContextFactory)
            tags.Add(tag)
            tags.AddTaskTag(tag, taskId)
            tags.SaveChanges()
            Try
                Dim again As New TaskTagsRepository(Contexts.ContextFactory)
                ' A second repository reads the tag back by id; Single fails if there is none or
                ' more than one.
                Dim loaded = again.GetTags({tag.Id}).Single()
                Assert.Equal("A", loaded.Shortname)
                ' The flag is written through MarkAsChanged and SaveChanges on the same repository
                ' that loaded the tag.
                loaded.IsDeleted = True
                again.MarkAsChanged(loaded)
                again.SaveChanges()
                ' With False the deleted tag must be missing; with True it must be present.
                Assert.DoesNotContain(again.GetTags(False, Nothing), Function(t) t.Id = tag.Id)
                Assert.Contains(again.GetTags(True, Nothing), Function(t) t.Id = tag.Id)

                ' After Delete, a third repository must find neither the tag by its id nor any tag
                ' for the task. So deleting the tag also removes its assignment.
                again.Delete(loaded)
                again.SaveChanges()
                Dim afterwards As New TaskTagsRepository(Contexts.ContextFactory)
                Assert.Empty(afterwards.GetTags({tag.Id}))
                Assert.Empty(afterwards.GetTaskTags(taskId))
            Finally
                ' Cleanup also covers a run that fails before the delete, when both rows still
                ' exist.
                RemoveRows(Function(c) c.TaskTagsSet, Function(x) x.TaskUID = taskId)
                RemoveRows(Function(c) c.TagsSet, Function(x) x.TagUID = tag.Id)
            End Try
        End Sub
    End Class
End Namespace
