Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories.MeetingManagement
Imports VbTests.DataTests
Imports ViewModels.Common
Imports Xunit

''' <summary>A meeting's protocols in 013's protocol list on 012's meeting unit of work on MariaDB.</summary>
Public Class ProtocolsTests

    <Fact>
    Public Async Function ARemovedProtocolMarksAChangeAndIsDeletedOnSave() As Task
        Dim meetingId = Guid.NewGuid()
        ' The protocol is tied to a fresh id only through LinkUID and LinkTyp; no meeting row is
        ' stored.
        Dim stored As New Protokolle With {.ProtokolleintragUID = Guid.NewGuid(), .LinkUID = meetingId, .LinkTyp = ProtokollLinkTypen.ENTRY_Meeting, .Titel = "Abnahme"}
        Store(stored)
        Try
            Dim repository As New MeetingUnitOfWork(Contexts.ContextFactory)
            ' The test keeps the same unit of work the view model uses, so its own SaveChanges
            ' writes the removal the view model made.
            Dim viewModel As New ProtocolsViewModel(repository, Guid.NewGuid(), New Rethrowing())
            Await viewModel.LoadProtocolsAsync(ProtokollLinkTypen.ENTRY_Meeting, meetingId)
            ' Loading the link exposes the stored protocol's title as Name.
            Assert.Equal("Abnahme", viewModel.Name)

            ' Removing only marks a change; nothing reaches the database until the unit of work
            ' saves.
            viewModel.RemoveProtocol()
            Assert.True(viewModel.HasChanges)
            repository.SaveChanges()
            ' A fresh context reads the database and not the unit of work's tracked state.
            Using context = Contexts.ContextFactory.Invoke()
                Assert.False(context.ProtokolleSet.Any(Function(x) x.LinkUID = meetingId))
            End Using
        Finally
            ' Cleans up if the test fails before the save removes the row.
            RemoveRows(Function(c) c.ProtokolleSet, Function(x) x.LinkUID = meetingId)
        End Try
    End Function

End Class
