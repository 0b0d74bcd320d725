Imports HumanResourcesEnums
Imports Models.Notes
Imports Xunit

Namespace DataTests
    ''' <summary>A link's notes through the task unit of work and NotesViewModel, on MariaDB.</summary>
    Public Class NotesTests
        <Fact>
        Public Sub NotesViewModelShowsCurrentAndArchivedNotesButNotOpenOnes()
            Dim taskId = Guid.NewGuid()
            Dim creator = Guid.NewGuid()
            Dim work As New Repositories.TaskManagement.TaskUnitOfWork(Contexts.ContextFactory)
            ' Four notes on one task: two current, one archived and one not done. Each title is
            ' its state's name, so the assertion can read the states back.
            For Each state In {NotizStatus.Aktuell, NotizStatus.Aktuell, NotizStatus.Archiviert, NotizStatus.NichtErledigt}
                work.Notes.Add(New Note With {.NoteUID = Guid.NewGuid(), .CreatorUID = creator, .LinkType = NotizenLinkTypen.Aufgaben, .LinkUID = taskId,
                               .State = state, .Title = state.ToString(), .CreationDay = Date.Now})
            Next
            work.SaveChanges()
            Try
                ' A second TaskUnitOfWork has nothing tracked from the one that saved, so the view
                ' model's notes come from the database.
                Dim viewModel As New ViewModels.Notes.NotesViewModel(New Repositories.TaskManagement.TaskUnitOfWork(Contexts.ContextFactory).Notes, creator, New Rethrowing(),
                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                viewModel.LoadNotesAsync(NotizenLinkTypen.Aufgaben, taskId).Wait()
                ' Ordering by title makes the check independent of load order; the NichtErledigt
                ' note must be missing.
                Assert.Equal({"Aktuell", "Aktuell", "Archiviert"}, viewModel.Notes.Select(Function(n) n.Title).OrderBy(Function(t) t))
            Finally
                ' This runs even when the assertion fails, so none of this task's notes is left in
                ' the database.
                RemoveRows(Function(c) c.NotizenSet, Function(x) x.LinkUID = taskId)
            End Try
        End Sub
    End Class
End Namespace
