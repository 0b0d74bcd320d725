Imports HumanResourcesEnums
Imports Models.TaskManagement
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Common
Imports ViewModels.TaskManagement.Folders
Imports ViewModels.Common
Imports Repositories.TaskManagement
Imports Xunit

Namespace DataTests
    ''' <summary>Tasks, task folders and the task board on MariaDB.</summary>
    Public Class TasksTests
        <Fact>
        Public Sub VersionInfoOfATaskIsSavedChangedAndDeleted()
            ' The task id is new on every run, so GetTaskInfo can only find the row this test
            ' adds, and the final Delete removes it again.
            Dim taskId = Guid.NewGuid()
            Dim infos As New VersionInfoRepository(Contexts.ContextFactory)
            Dim info As New VersionInfo With {.VersionInfoUID = Guid.NewGuid(), .TaskUID = taskId, .AvailableSinceVersion = "5.1", .CustomerInformation = "Export nach CSV", .InternalInformation = "Ticket 12"}
            infos.Add(info)
            infos.SaveChanges()

            ' A second repository reads the row back, so the assertion does not rest on the object
            ' that was handed to the first repository's Add.
            Dim again As New VersionInfoRepository(Contexts.ContextFactory)
            Dim loaded = again.GetTaskInfo(taskId).Single()
            Assert.Equal("Export nach CSV", loaded.CustomerInformation)
            loaded.AvailableSinceVersion = "5.2"
            ' The loaded entity is edited in place and then flagged with MarkAsChanged before
            ' SaveChanges; the read through a third repository shows that version 5.2 was written.
            again.MarkAsChanged(loaded)
            again.SaveChanges()
            Assert.Equal("5.2", New VersionInfoRepository(Contexts.ContextFactory).GetInfo(info.VersionInfoUID).AvailableSinceVersion)

            ' The repository that loaded and updated the row also deletes it, and the empty result
            ' from a new repository confirms the delete.
            again.Delete(loaded)
            again.SaveChanges()
            Assert.Empty(New VersionInfoRepository(Contexts.ContextFactory).GetTaskInfo(taskId))
        End Sub

        <Fact>
        Public Sub ReminderOfATaskIsSetAndClearedThroughItsViewModel()
            ' Both ids are new, so the first load finds no reminder and IsReminderSet starts out
            ' false.
            Dim taskId = Guid.NewGuid(), employmentId = Guid.NewGuid()
            Dim reminders As New RemindersRepository(Contexts.ContextFactory)
            Dim viewModel As New EditReminderViewModel(reminders, exceptionHandler:=New Rethrowing())
            viewModel.LoadReminderAsync(ErinnerungenLinkTypen.Aufgabe, taskId, employmentId).Wait()
            Assert.False(viewModel.IsReminderSet)
            ' The edits go through the view model, but the test saves the repository it was given;
            ' the next load through a fresh repository sees the reminder, so the edits were passed
            ' on to that repository.
            viewModel.IsReminderSet = True
            viewModel.RemindAt = #2030-03-04 08:30:00#
            viewModel.NotifyLevel = NotificationLevel.High
            Assert.True(viewModel.HasUnsavedChanges)
            reminders.SaveChanges()

            Dim againReminders As New RemindersRepository(Contexts.ContextFactory)
            Dim again As New EditReminderViewModel(againReminders, exceptionHandler:=New Rethrowing())
            again.LoadReminderAsync(ErinnerungenLinkTypen.Aufgabe, taskId, employmentId).Wait()
            Assert.True(again.IsReminderSet)
            Assert.Equal(#2030-03-04 08:30:00#, again.RemindAt)
            Assert.Equal(NotificationLevel.High, again.NotifyLevel)
            ' Clearing IsReminderSet and saving againReminders removes the reminder as far as a
            ' later load can tell, because the third view model reports none.
            again.IsReminderSet = False
            againReminders.SaveChanges()

            Dim afterwards As New EditReminderViewModel(New RemindersRepository(Contexts.ContextFactory), exceptionHandler:=New Rethrowing())
            afterwards.LoadReminderAsync(ErinnerungenLinkTypen.Aufgabe, taskId, employmentId).Wait()
            Assert.False(afterwards.IsReminderSet)
        End Sub

        <Fact>
        Public Sub FolderListShowsTheSignedInEmploymentsFoldersThatAreValid()
            Dim services As New SignedIn()
            Dim folders As New FoldersRepository(Contexts.ContextFactory)
            ' Both folders are owned by the signed-in employment, so they differ only in
            ' ValidUntil.
            Dim owned As New TaskFolder With {.ProjectUID = Guid.NewGuid(), .Groupable_Name = "Eigene Aufgaben", .OwnerUID = services.Employment}
            ' A ValidUntil of yesterday makes this folder expired, and the assertion expects it to
            ' be left out of the list.
            Dim expired As New TaskFolder With {.ProjectUID = Guid.NewGuid(), .Groupable_Name = "Abgelaufen", .OwnerUID = services.Employment, .ValidUntil = Date.Today.AddDays(-1)}
            ' ids limits the assertion to this test's two folders, since the list may also hold
            ' other folders of the same employment; the cleanup uses ids too.
            Dim ids = {owned.ProjectUID, expired.ProjectUID}
            folders.Add(owned)
            folders.Add(expired)
            ' An employment row with the signed-in employment's id is stored alongside the
            ' folders, and the Finally block removes it.
            Store(New ADR_Beschäftigungen With {.BeschäftigungUID = services.Employment, .MitarbeiterUID = Guid.NewGuid()})
            Save(AddressOf folders.SaveChanges)
            Try
                Dim viewModel As New FoldersListViewModel(New FoldersRepository(Contexts.ContextFactory), services)
                viewModel.LoadFoldersAsync().Wait()
                ' Only "Eigene Aufgaben" is expected, so a folder whose ValidUntil lies before
                ' today is not listed.
                Assert.Equal({"Eigene Aufgaben"}, viewModel.Folders.Where(Function(f) ids.Contains(f.ProjectUID)).Select(Function(f) f.Groupable_Name))
            Finally
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = services.Employment)
                ' The folders are removed through FST_ProjekteSet by ProjektUID, which holds the
                ' same ids the test set as ProjectUID.
                RemoveRows(Function(c) c.FST_ProjekteSet, Function(x) ids.Contains(x.ProjektUID))
            End Try
        End Sub
    End Class
End Namespace
