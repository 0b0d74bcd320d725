' Keeps additions, edits and deletions of sync clients in memory and writes them to the database
' in one pass. Reads lay the buffered state over rows projected from SystemSyncClientSet, so
' pending changes are visible before they are saved. SaveChanges opens a context from the injected
' factory, applies changed, deleted and then new clients, commits and clears the buffers.
' ClearChanges on its own throws pending work away. Each public read or save creates and disposes
' its own context.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Repositories.CustomerManagement

Namespace CustomerManagement
  Public Class SyncClientsRepository
    Implements ISyncClientsRepository


    ''' <summary>
    ''' Membership in the client sets follows SyncClient's own equality, so an equal client is held
    ''' only once. Deletions are kept by SyncUID alone.
    ''' </summary>
    Private _changedClients As New HashSet(Of SyncClient)
    Private _deletedClients As New HashSet(Of Guid)
    Private _newClients As New HashSet(Of SyncClient)

    ''' <summary>
    ''' Every use disposes the context it gets, so the factory must hand out a new one on each call.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)


    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then
        Throw New ArgumentNullException("contextFactory")
      End If
      _contextFactory = contextFactory
    End Sub

    Public Sub Add(client As SyncClient) Implements ISyncClientsRepository.Add
      If client IsNot Nothing AndAlso Not _newClients.Contains(client) Then
        _newClients.Add(client)
      End If
    End Sub

    Public Sub Delete(client As SyncClient) Implements ISyncClientsRepository.Delete
      If client IsNot Nothing Then
        ' A client that was only pending insertion is simply dropped and never reaches the
        ' database; any other client has its SyncUID queued for deletion. Removing it from the
        ' changed set stops a later update of a removed row.
        If _newClients.Contains(client) Then
          _newClients.Remove(client)
        Else
          _deletedClients.Add(client.SyncUID)
        End If
        _changedClients.Remove(client)
      End If
    End Sub

    Public Sub DeleteRange(clients As IEnumerable(Of SyncClient)) Implements ISyncClientsRepository.DeleteRange
      If clients IsNot Nothing Then
        For Each entry In clients
          Delete(entry)
        Next
      End If
    End Sub

    Public Sub MarkAsChanged(client As SyncClient) Implements ISyncClientsRepository.MarkAsChanged
      If client IsNot Nothing AndAlso Not _changedClients.Contains(client) Then
        _changedClients.Add(client)
      End If
    End Sub

    Public Function GetClient(id As Guid) As SyncClient Implements ISyncClientsRepository.GetClient
      ' Search order is changed, then new, then the database, unless the id is queued for
      ' deletion. A deleted id with no buffered copy returns Nothing.
      Dim result = _changedClients.FirstOrDefault(Function(x) x.SyncUID = id)
      If result Is Nothing Then
        result = _newClients.FirstOrDefault(Function(x) x.SyncUID = id)
      End If
      If result Is Nothing AndAlso Not _deletedClients.Contains(id) Then
        Using context = _contextFactory.Invoke
          result = GetClients(context).FirstOrDefault(Function(x) x.SyncUID = id)
        End Using
      End If

      Return result
    End Function

    Public Function GetClients(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SyncClient) Implements ISyncClientsRepository.GetClients
      Dim result As IEnumerable(Of SyncClient)
      Using context = _contextFactory.Invoke
        context.SetAsReadOnly
        ' Database rows with a buffered edit or a pending deletion are left out, and buffered new
        ' and changed clients are appended instead. Example: for system S the database holds A and
        ' B, B is changed and C is new, so the result is A, then C and the edited B.
        Dim ids = (From x In _changedClients Select x.SyncUID).Union(_deletedClients)
        ' ToList runs the query while the context is still open. systemIds must not be Nothing.
        Dim list = (From x In GetClients(context) Where systemIds.Contains(x.SystemUID) AndAlso Not ids.Contains(x.SyncUID)).ToList
        list.AddRange(From x In _newClients.Union(_changedClients) Where systemIds.Contains(x.SystemUID) AndAlso Not _deletedClients.Contains(x.SyncUID))
        result = list
      End Using
      Return result
    End Function

    Private Function GetClients(context As Entities) As IQueryable(Of SyncClient)
      Return (From x In context.SystemSyncClientSet
              Select New SyncClient With {
                .AutoSyncInterval = x.AutoSyncIntervall,
                .AutoSyncIntervalEnd = x.AutoSyncZeitraumEnde,
                .AutoSyncIntervalStart = x.AutoSyncZeitraumStart,
                 .AutoSyncMinutes = x.AutoSyncMinuten,
                  .IsService = x.IstService,
                  .LogsFolder = x.LogsOrdner,
                 .Method = x.Methode,
                  .Publication = x.Veröffentlichung,
                 .SnapshotsFolder = x.MomentaufnahmenOrdner,
                  .SyncIniPath = x.SyncIniPfad,
                 .SyncUID = x.SyncClientUID,
                  .SystemUID = x.SystemUID
          })
    End Function

    Public Sub ClearChanges() Implements ISyncClientsRepository.ClearChanges
      _changedClients.Clear()
      _deletedClients.Clear()
      _newClients.Clear()
    End Sub

    Public Sub SaveChanges() Implements ISyncClientsRepository.SaveChanges
      Using context = _contextFactory.Invoke
        ' Opening the connection explicitly keeps one connection for the lookups and the commit.
        context.Database.Connection.Open()
        SaveChanges(context)
        context.SaveChanges()
        ' Buffers are cleared only after the commit returns; if it throws, the pending changes
        ' stay for a retry.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Stages changes on a caller's context without committing or clearing, so the caller owns the
    ''' commit and the ClearChanges call. A client that is both new and changed has no row yet, so
    ''' the update skips it and the insert carries its current values.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedClients.Count > 0 Then
        SaveChangedClients(context)
      End If
      If _deletedClients.Count > 0 Then
        SaveDeletedClients(context)
      End If
      If _newClients.Count > 0 Then
        SaveNewClients(context)
      End If
    End Sub

    Private Sub SaveChangedClients(context As Entities)
      Dim ids = (From x In _changedClients Select x.SyncUID)
      Dim clients = (From x In context.SystemSyncClientSet
         Where (ids.Contains(x.SyncClientUID))).ToDictionary(Function(x) x.SyncClientUID, Function(x) x)
      Dim client As SystemSyncClient = Nothing
      For Each entry In _changedClients
        ' Changed clients whose row no longer exists are skipped silently.
        If clients.TryGetValue(entry.SyncUID, client) Then
          client.AutoSyncIntervall = entry.AutoSyncInterval
          client.AutoSyncMinuten = entry.AutoSyncMinutes
          client.AutoSyncZeitraumEnde = entry.AutoSyncIntervalEnd
          client.AutoSyncZeitraumStart = entry.AutoSyncIntervalStart
          client.IstService = entry.IsService
          client.LogsOrdner = entry.LogsFolder
          client.Methode = entry.Method
          client.MomentaufnahmenOrdner = entry.SnapshotsFolder
          client.SyncClientUID = entry.SyncUID
          client.SyncIniPfad = entry.SyncIniPath
          client.SystemUID = entry.SystemUID
          client.Veröffentlichung = entry.Publication
        End If
      Next
    End Sub

    Private Sub SaveDeletedClients(context As Entities)
      ' ToList loads the matching rows so the context tracks them before removal.
      context.SystemSyncClientSet.RemoveRange((From x In context.SystemSyncClientSet Where _deletedClients.Contains(x.SyncClientUID)).ToList)
    End Sub

    Private Sub SaveNewClients(context As Entities)
      ' Deferred projection: AddRange enumerates it, building one entity per new client.
      Dim clients = From x In _newClients
                    Select New SystemSyncClient With {
                    .AutoSyncIntervall = x.AutoSyncInterval,
                    .AutoSyncMinuten = x.AutoSyncMinutes,
                    .AutoSyncZeitraumEnde = x.AutoSyncIntervalEnd,
                    .AutoSyncZeitraumStart = x.AutoSyncIntervalStart,
                    .IstService = x.IsService,
                    .LogsOrdner = x.LogsFolder,
                    .Methode = x.Method,
                    .MomentaufnahmenOrdner = x.SnapshotsFolder,
                    .SyncClientUID = x.SyncUID,
                    .SyncIniPfad = x.SyncIniPath,
                    .SystemUID = x.SystemUID,
                    .Veröffentlichung = x.Publication
                    }
      context.SystemSyncClientSet.AddRange(clients)
    End Sub

  End Class

End Namespace
