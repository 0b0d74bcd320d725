Imports System.IO
Imports LiteDB
Imports Repositories
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>
    ''' The local mail server store on LiteDB 5, opened anew for each save and load as the
    ''' repository's database factory does.
    ''' </summary>
    Public Class LocalMailServersTests
        <Fact>
        Public Sub ServersAreSavedFoundAndDeletedInTheLocalStore()
            ' The N format gives the GUID without hyphens, so each run gets its own database file
            ' in the temp folder.
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), $"mailservers-{Guid.NewGuid():N}.db")
            Try
                ' The factory lambda opens a new LiteDatabase on the same file whenever the
                ' repository calls it.
                Dim servers As New Mails.LocalMailServerRepository(Function() New LiteDatabase(path))
                Dim office As New Models.Mails.MailServer With {.Id = Guid.NewGuid(), .Titel = "Büro", .InboxServer = "imap.example.invalid"}
                Dim home As New Models.Mails.MailServer With {.Id = Guid.NewGuid(), .Titel = "Heim", .InboxServer = "pop.example.invalid"}
                servers.Add(office)
                servers.Add(home)
                servers.SaveChanges()

                ' A second repository reads from the file, so it sees only what SaveChanges has
                ' written.
                Dim again As New Mails.LocalMailServerRepository(Function() New LiteDatabase(path))
                Assert.Equal("Büro", again.GetMailServerByInbox("imap.example.invalid").Titel)
                again.Delete(again.GetMailServer(home.Id))
                again.SaveChanges()

                ' A third repository lists office alone: the deletion of home was saved.
                Assert.Equal({office.Id}, New Mails.LocalMailServerRepository(Function() New LiteDatabase(path)).GetMailServers().Select(Function(s) s.Id).ToArray())
            Finally
                ' The Finally block deletes the file even when an assertion fails.
                File.Delete(path)
            End Try
        End Sub
    End Class
End Namespace
