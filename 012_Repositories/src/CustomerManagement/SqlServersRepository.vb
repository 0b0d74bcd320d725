' Buffers SQL server records in memory as pending additions, edits and deletions, and writes them
' through an Entity Framework context only when SaveChanges runs. Reads merge stored rows with
' these buffers so callers see their unsaved work: pending edits and deletions hide the stored
' row, and pending additions and edits are returned in its place. SaveChanges takes a fresh
' context from the factory, applies edits, then deletions, then additions, commits, and empties
' the buffers. The three sets live for the life of the instance and are shared by every call on
' it, so ClearChanges discards anything not yet saved.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Repositories.ModelExtensions
Imports System.Data.Entity

Namespace CustomerManagement
    Public Class SqlServersRepository
        Implements ISqlServersRepository

        Private _contextFactory As Func(Of Entities)
        Private _changedServers As HashSet(Of CustomerSqlServer) = New HashSet(Of CustomerSqlServer)()
        ''' <summary>
        ''' Deletions are kept only by UID because removing a row needs nothing else from the
        ''' object.
        ''' </summary>
        Private _deletedServers As HashSet(Of Guid) = New HashSet(Of Guid)()
        Private _newServers As HashSet(Of CustomerSqlServer) = New HashSet(Of CustomerSqlServer)()

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

#Region "Add, Delete, MarkAsChanged"

        Public Sub Add(sqlServer As CustomerSqlServer) Implements ISqlServersRepository.Add
            If sqlServer IsNot Nothing AndAlso Not _newServers.Contains(sqlServer) Then
                _newServers.Add(sqlServer)
            End If
        End Sub

        ''' <summary>
        ''' A server that is still a pending addition is simply dropped, so it never reaches the
        ''' database; otherwise its UID is queued for removal. In both cases any pending edit is
        ''' discarded, so SaveChangedServers will not write it back.
        ''' </summary>
        Public Sub Delete(sqlServer As CustomerSqlServer) Implements ISqlServersRepository.Delete
            If sqlServer IsNot Nothing Then
                If _newServers.Contains(sqlServer) Then
                    _newServers.Remove(sqlServer)
                Else
                    _deletedServers.Add(sqlServer.SqlServerUID)
                End If
                _changedServers.Remove(sqlServer)
            End If
        End Sub

        Public Sub DeleteRange(servers As IEnumerable(Of CustomerSqlServer)) Implements ISqlServersRepository.DeleteRange
            If servers IsNot Nothing Then
                For Each server In servers
                    Delete(server)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The object itself is queued, so SaveChangedServers copies whatever values it holds at
        ''' save time, not at the time of this call.
        ''' </summary>
        Public Sub MarkAsChanged(sqlServer As CustomerSqlServer) Implements ISqlServersRepository.MarkAsChanged
            If sqlServer IsNot Nothing AndAlso Not _changedServers.Contains(sqlServer) Then
                _changedServers.Add(sqlServer)
            End If
        End Sub

#End Region

#Region "Get"

        Public Function GetSqlServer(id As Guid) As CustomerSqlServer Implements ISqlServersRepository.GetSqlServer
            ' Lookup order is pending edits, then pending additions, then the database, and the
            ' database is skipped for a UID queued for deletion; a deleted or unknown id returns
            ' Nothing.
            Dim server = _changedServers.FirstOrDefault(Function(x) x.SqlServerUID = id)
            If server Is Nothing Then server = _newServers.FirstOrDefault(Function(x) x.SqlServerUID = id)
            If server Is Nothing AndAlso Not _deletedServers.Contains(id) Then
                Using context = _contextFactory()
                    server = GetSqlServers(context).FirstOrDefault(Function(x) x.SqlServerUID = id)
                End Using
            End If
            Return server
        End Function

        Public Function GetSqlServers(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerSqlServer) Implements ISqlServersRepository.GetSqlServers
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Stored rows whose UID has a pending edit or deletion are left out so the
                ' in-memory version, or nothing, takes their place.
                Dim excludedIds = _changedServers.Select(Function(x) x.SqlServerUID).Union(_deletedServers)
                Dim q = GetSqlServers(context) _
                        .Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso Not excludedIds.Contains(x.SqlServerUID)) _
                        .ToList()
                ' For example, with systemIds holding system A, the result is A's stored rows
                ' minus excluded ones, followed by pending additions and edits for A that are not
                ' queued for deletion.
                Dim q2 = _newServers.Union(_changedServers).Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso Not _deletedServers.Contains(x.SqlServerUID))
                q.AddRange(q2)
                Return q
            End Using
        End Function

        ''' <summary>
        ''' The projection builds CustomerSqlServer objects inside the query, so results are not
        ''' tracked by the context; edits to them reach the database only through MarkAsChanged and
        ''' SaveChanges.
        ''' </summary>
        Private Function GetSqlServers(context As Entities) As IQueryable(Of CustomerSqlServer)
            Return context.SystemSqlServerSet _
                    .Select(Function(x) New CustomerSqlServer() With {.Database = x.Datenbankname,
                        .IsActive = x.Aktiv,
                        .IsExpressVersion = x.IstExpress,
                        .Note = x.Notiz,
                        .Password = x.Passwort,
                        .Server = x.Servername,
                        .SqlServerUID = x.SqlServerUID,
                        .SystemUID = x.SystemUID,
                        .User = x.Username,
                        .ValidFrom = x.GültigVon,
                        .ValidTo = x.GültigBis,
                        .Version = x.Version})
        End Function

#End Region

#Region "ClearChanges, SaveChanges"

        Public Sub ClearChanges() Implements ISqlServersRepository.ClearChanges
            _changedServers.Clear()
            _deletedServers.Clear()
            _newServers.Clear()
        End Sub

        Public Sub SaveChanges() Implements ISqlServersRepository.SaveChanges
            Using context = _contextFactory()
                ' Opening the connection up front keeps the save steps and the commit on one
                ' connection. The buffers are cleared only after context.SaveChanges returns, so
                ' if it throws, the pending changes stay queued.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Lets a caller fold these changes into its own context and commit it; this overload
        ''' neither commits nor clears the buffers.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedServers.Count > 0 Then SaveChangedServers(context)
            If _deletedServers.Count > 0 Then SaveDeletedServers(context)
            If _newServers.Count > 0 Then SaveNewServers(context)
        End Sub

        Private Sub SaveChangedServers(context As Entities)
            Dim serverUids = _changedServers.Select(Function(x) x.SqlServerUID)
            ' One query loads the tracked entities for all edited UIDs; an edited server with no
            ' stored row is skipped by TryGetValue, and assigned values are written when the
            ' context commits.
            Dim servers = context.SystemSqlServerSet _
                                  .Where(Function(x) serverUids.Contains(x.SqlServerUID)) _
                                  .ToDictionary(Function(x) x.SqlServerUID, Function(x) x)
            Dim item As SystemSqlServer = Nothing
            For Each server As CustomerSqlServer In _changedServers
                If servers.TryGetValue(server.SqlServerUID, item) = True Then
                    item.Aktiv = server.IsActive
                    item.Datenbankname = server.Database
                    item.GültigBis = server.ValidTo
                    item.GültigVon = server.ValidFrom
                    item.IstExpress = server.IsExpressVersion
                    item.Notiz = server.Note
                    item.Passwort = server.Password
                    item.Servername = server.Server
                    item.SqlServerUID = server.SqlServerUID
                    item.SystemUID = server.SystemUID
                    item.Username = server.User
                    item.Version = server.Version
                End If
            Next
        End Sub

        Private Sub SaveDeletedServers(context As Entities)
            ' Rows are loaded before removal because RemoveRange works on entities; UIDs with no
            ' stored row are ignored.
            context.SystemSqlServerSet.RemoveRange(context.SystemSqlServerSet.Where(Function(x) _deletedServers.Contains(x.SqlServerUID)).ToList())
        End Sub

        Private Sub SaveNewServers(context As Entities)
            ' Each new entity takes its SqlServerUID from the caller's object, so the key comes
            ' from the caller, not the database.
            Dim servers = _newServers.
                Select(Function(x) New SystemSqlServer() With {.Aktiv = x.IsActive,
                    .Datenbankname = x.Database,
                    .GültigBis = x.ValidTo,
                    .GültigVon = x.ValidFrom,
                    .IstExpress = x.IsExpressVersion,
                    .Notiz = x.Note,
                    .Passwort = x.Password,
                    .Servername = x.Server,
                    .SqlServerUID = x.SqlServerUID,
                    .SystemUID = x.SystemUID,
                    .Username = x.User,
                    .Version = x.Version})
            context.SystemSqlServerSet.AddRange(servers)
        End Sub

#End Region

    End Class
End Namespace
