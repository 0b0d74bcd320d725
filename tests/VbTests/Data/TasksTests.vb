Imports Models.TaskManagement
Imports Repositories.TaskManagement
Imports Xunit

Namespace DataTests
    ''' <summary>Tasks, task folders and the task board on MariaDB.</summary>
    Public Class TasksTests
        <Fact>
        Public Sub VersionInfoOfATaskIsSavedChangedAndDeleted()
            Dim taskId = Guid.NewGuid()
            Dim infos As New VersionInfoRepository(Contexts.ContextFactory)
            Dim info As New VersionInfo With {.VersionInfoUID = Guid.NewGuid(), .TaskUID = taskId, .AvailableSinceVersion = "5.1", .CustomerInformation = "Export nach CSV", .InternalInformation = "Ticket 12"}
            infos.Add(info)
            infos.SaveChanges()

            Dim again As New VersionInfoRepository(Contexts.ContextFactory)
            Dim loaded = again.GetTaskInfo(taskId).Single()
            Assert.Equal("Export nach CSV", loaded.CustomerInformation)
            loaded.AvailableSinceVersion = "5.2"
            again.MarkAsChanged(loaded)
            again.SaveChanges()
            Assert.Equal("5.2", New VersionInfoRepository(Contexts.ContextFactory).GetInfo(info.VersionInfoUID).AvailableSinceVersion)

            again.Delete(loaded)
            again.SaveChanges()
            Assert.Empty(New VersionInfoRepository(Contexts.ContextFactory).GetTaskInfo(taskId))
        End Sub
    End Class
End Namespace
