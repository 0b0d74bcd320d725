' Keeps mail server records in a LiteDB collection, using the same pending-change scheme as the
' assignment repository. Add, MarkAsChanged and Delete fill in-memory sets, and SaveChanges writes
' updates, deletes and inserts in that order before clearing them. Each query method opens its own
' database from the factory and reads only saved data. GetEmploymentMailServer finds the servers
' currently assigned to an employment by joining through the assignments collection, which it
' addresses by that repository's table name.
Imports System.Collections.Generic
Imports LiteDB
Imports Models.Mails
Namespace Mails
Public Class LocalMailServerRepository
    Implements Models.Mails.IMailServerRepository

    Public Const dbTableName As String = "mailServers"

    ReadOnly _dbFactory As Func(Of LiteDatabase)

    Private _newServers As New HashSet(Of MailServer)
    Private _deletedServers As New HashSet(Of Guid)
    Private _changedServers As New HashSet(Of MailServer)

    Public Sub New(dbFactory As Func(Of LiteDatabase))
        If dbFactory Is Nothing Then Throw New ArgumentNullException(NameOf(dbFactory))
        _dbFactory = dbFactory
    End Sub

    Public Sub Add(server As MailServer) Implements IMailServerRepository.Add

        If server Is Nothing Then Exit Sub

        If _newServers.Contains(server) Then
            Exit Sub
        End If

        _newServers.Add(server)

    End Sub

    Public Sub Delete(server As MailServer) Implements IMailServerRepository.Delete

        If server Is Nothing Then Exit Sub

        ' A server that was never saved is just removed from the insert queue. Otherwise its Id is
        ' queued for deletion and any pending update is dropped.
        If _newServers.Contains(server) Then
            _newServers.Remove(server)
            Exit Sub
        End If

        _deletedServers.Add(server.Id)

        If _changedServers.Contains(server) Then
            _changedServers.Remove(server)
        End If

    End Sub

    Public Sub MarkAsChanged(server As MailServer) Implements IMailServerRepository.MarkAsChanged

        If server Is Nothing Then Exit Sub

        ' A pending insert already carries the server's current state, so it is not also queued as
        ' an update.
        If _newServers.Contains(server) Then
            Exit Sub
        End If

        If _changedServers.Contains(server) Then
            Exit Sub
        End If

        _changedServers.Add(server)

    End Sub

    Public Sub ClearChanges() Implements Models.Mails.IMailServerRepository.ClearChanges

        _newServers.Clear()
        _deletedServers.Clear()
        _changedServers.Clear()

    End Sub

    Public Sub SaveChanges() Implements IMailServerRepository.SaveChanges
        Using db As LiteDatabase = _dbFactory.Invoke
            SaveChanges(db)
            ' Runs only when SaveChanges(db) returns normally, so a failed write leaves the
            ' pending sets in place for a retry.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Overload for an already open database shared with other writers. It does not clear the
    ''' pending sets, so the caller must call ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(db As LiteDatabase)

        Dim servers As LiteCollection(Of MailServer)

        servers = db.GetCollection(Of MailServer)(dbTableName)

        If _changedServers.Count > 0 Then SaveChangedServers(servers)
        If _deletedServers.Count > 0 Then SaveDeletedServers(servers)
        If _newServers.Count > 0 Then SaveNewServers(servers)

    End Sub

    Private Sub SaveNewServers(servers As LiteCollection(Of MailServer))

        servers.Insert(_newServers)

    End Sub

    Private Sub SaveChangedServers(servers As LiteCollection(Of MailServer))

        servers.Update(_changedServers)

    End Sub

    Private Sub SaveDeletedServers(servers As LiteCollection(Of MailServer))

        servers.DeleteMany(Function(s) _deletedServers.Contains(s.Id))

    End Sub

    Public Function GetEmploymentMailServer(employmentId As Guid) As IList(Of MailServer) Implements IMailServerRepository.GetEmploymentMailServer

        Using db As LiteDatabase = _dbFactory.Invoke
            Dim servers As LiteCollection(Of MailServer) = db.GetCollection(Of MailServer)(dbTableName)
            Dim assignments As LiteCollection(Of EmploymentMailServerAssignment) = db.GetCollection(Of EmploymentMailServerAssignment)(LocalEmploymentMailServerAssignmentsRepository.dbTableName)
            ' Date.Today has no time part, so an assignment whose ValidTo falls on today still
            ' counts, while one that ended yesterday does not. Assignments without a ValidTo never
            ' expire.
            Dim now As Date = Date.Today
            ' Only the ServerId of each matching assignment is kept, and servers are then filtered
            ' to those Ids.
            Dim serverIds = assignments.Find(Function(s) s.EmploymentId = employmentId AndAlso (Not s.ValidTo.HasValue OrElse s.ValidTo.Value >= now)).Select(Function(s) s.ServerId)
            GetEmploymentMailServer = servers _
                .Find(Function(s) serverIds.Contains(s.Id)) _
                .ToList
        End Using

    End Function

    Public Function GetMailServers() As IList(Of MailServer) Implements IMailServerRepository.GetMailServers
        Using db As LiteDatabase = _dbFactory.Invoke
            Dim servers As LiteCollection(Of MailServer) = db.GetCollection(Of MailServer)(dbTableName)
            GetMailServers = servers _
                .Find(Function(s) True) _
                .ToList
        End Using
    End Function

    Public Function GetMailServer(id As Guid) As MailServer Implements IMailServerRepository.GetMailServer
        Using db As LiteDatabase = _dbFactory.Invoke
            Dim servers As LiteCollection(Of MailServer) = db.GetCollection(Of MailServer)(dbTableName)
            ' Returns Nothing when no server has this Id.
            GetMailServer = servers.FindOne(Function(s) s.Id = id)
        End Using
    End Function

    Public Function GetMailServerByInbox(inbox As String) As MailServer Implements IMailServerRepository.GetMailServerByInbox
        Using db As LiteDatabase = _dbFactory.Invoke
            Dim servers As LiteCollection(Of MailServer) = db.GetCollection(Of MailServer)(dbTableName)
            ' Matches the InboxServer field by name through a LiteDB query. If several servers
            ' share the inbox only one of them is returned, and Nothing is returned if none match.
            GetMailServerByInbox = servers.FindOne(Query.EQ(NameOf(MailServer.InboxServer), inbox))
        End Using
    End Function

    Public Function GetMailServers(ids As IEnumerable(Of Guid)) As IList(Of MailServer) Implements IMailServerRepository.GetMailServers
        Using db As LiteDatabase = _dbFactory.Invoke
            Dim servers As LiteCollection(Of MailServer) = db.GetCollection(Of MailServer)(dbTableName)
            ' Filters the stored servers, so each server appears at most once, and Ids in ids with
            ' no stored server are skipped.
            GetMailServers = servers _
                .Find(Function(s) ids.Contains(s.Id)) _
                .ToList
        End Using
    End Function

End Class
End Namespace
