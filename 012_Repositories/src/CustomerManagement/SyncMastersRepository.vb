' Keeps a SyncMaster repository's pending additions, edits and deletions in memory and merges them
' with the stored rows on every read, so callers see their unsaved work before it is written.
' Reads and writes each open a fresh context from the factory and dispose it when done. A read
' excludes stored rows whose UID is pending change or deletion and appends the in-memory versions.
' Saving stages edits, then deletions, then inserts into one context, commits it, and only then
' clears the pending sets.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Models.HumanResources


Namespace CustomerManagement
  Public Class SyncMastersRepository
    Implements ISyncMastersRepository


    ''' <summary>
    ''' Called once per read or save. Every context it returns is disposed by the caller's Using
    ''' block, so no entity tracking carries over between operations.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)


    Public Sub New(contextFactory As Func(Of Entities))
      MyBase.New()

      If contextFactory Is Nothing Then
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If

      _contextFactory = contextFactory
    End Sub


    ''' <summary>
    ''' Pending state, compared by the equality SyncMaster provides. Deletions are kept by UID only,
    ''' because the stored row is all that needs to be removed.
    ''' </summary>
    Private _changedMasters As New HashSet(Of SyncMaster)
    Private _deletedMasters As New HashSet(Of Guid)
    Private _newMasters As New HashSet(Of SyncMaster)


    Public Sub Add(master As SyncMaster) Implements ISyncMastersRepository.Add
      If master Is Nothing OrElse _newMasters.Contains(master) Then Exit Sub

      _newMasters.Add(master)
    End Sub

    ''' <summary>
    ''' A master that was only added is dropped from the pending inserts and never reaches the
    ''' database. Any other master has its UID queued for deletion. In both cases a pending edit for
    ''' it is discarded.
    ''' </summary>
    Public Sub Delete(master As SyncMaster) Implements ISyncMastersRepository.Delete
      If master Is Nothing Then Exit Sub

      If _newMasters.Contains(master) Then
        _newMasters.Remove(master)
      Else
        _deletedMasters.Add(master.SyncMasterUID)
      End If

      _changedMasters.Remove(master)
    End Sub

    ''' <summary>
    ''' No check against the new or deleted sets. A new master marked as changed sits in both sets,
    ''' and SaveChangedMasters skips it because no stored row exists yet.
    ''' </summary>
    Public Sub MarkAsChanged(master As SyncMaster) Implements ISyncMastersRepository.MarkAsChanged
      If master Is Nothing OrElse _changedMasters.Contains(master) Then Exit Sub

      _changedMasters.Add(master)
    End Sub

    ''' <summary>
    ''' Example: stored rows A and B belong to customer C, A is marked changed, B is deleted and N
    ''' is new for C. The result is the in-memory A followed by N. The stored A and B are filtered
    ''' out.
    ''' </summary>
    Public Function GetSyncMasters(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of SyncMaster) Implements ISyncMastersRepository.GetSyncMasters
      If customerIds Is Nothing Then Return {}

      Using context = _contextFactory.Invoke
        context.SetAsReadOnly()

        ' UIDs whose stored row must not be returned, because it is either replaced by an
        ' in-memory edit or pending deletion.
        Dim allChanges = _changedMasters.Select(Function(x) x.SyncMasterUID).Union(_deletedMasters)

        ' ToList runs the query while the context is still open. The unsaved masters are then
        ' appended to the materialized list.
        Dim result = GetSyncMasters(context).Where(Function(x) Not allChanges.Contains(x.SyncMasterUID) AndAlso customerIds.Contains(x.CustomerUID)).ToList

        ' Union removes a master that is both new and changed, so it appears once. A UID pending
        ' deletion hides the master even if it is also in the new or changed set.
        Dim unsavedMasters = _changedMasters.Union(_newMasters).Where(Function(x) Not _deletedMasters.Contains(x.SyncMasterUID) AndAlso customerIds.Contains(x.CustomerUID))
        result.AddRange(unsavedMasters)

        Return result
      End Using
    End Function

    ''' <summary>
    ''' Maps each stored row field for field onto the SyncMaster model. The query is deferred and
    ''' only runs when the caller enumerates it inside its open context.
    ''' </summary>
    Private Function GetSyncMasters(context As Entities) As IQueryable(Of SyncMaster)
      Return From x In context.SyncMastersSet
             Select New SyncMaster With {.ChangedAt = x.GeändertAm,
                                         .ChangedByUID = x.GeändertDurch,
                                         .CreatedAt = x.ErstelltAm,
                                         .CreatorUID = x.ErstelltDurch,
                                         .CustomerUID = x.KundeUID,
                                         .DatabaseName = x.DatenbankName,
                                         .DatabasePassword = x.DatenbankPasswort,
                                         .DatabaseServer = x.DatenbankServer,
                                         .DatabaseServerVersion = x.DatenbankServerVersion,
                                         .DatabaseUser = x.DatenbankUser,
                                         .InstalledAt = x.EingerichtetAm,
                                         .InstallerUID = x.EingerichtetDurch,
                                         .PublicationName = x.VeröffentlichungsName,
                                         .PublicationPassword = x.VeröffentlichungsPasswort,
                                         .PublicationServer = x.VeröffentlichungsServer,
                                         .PublicationUser = x.VeröffentlichungsUser,
                                         .SnapshotFolder = x.MomentaufnahmeOrdner,
                                         .SnapshotIsCompressed = x.MomentaufnahmeIstKomprimiert,
                                         .SnapshotVirtualFolder = x.MomentaufnahmeVirtuellesVerzeichnis,
                                         .SyncMasterUID = x.SyncMasterUID,
                                         .UsedFrom = x.NutzungAb,
                                         .UsedUntil = x.NutzungBis,
                                         .WebLogin = x.WebLogin,
                                         .WebPassword = x.WebPasswort,
                                         .WebUrl = x.WebUrl
             }
    End Function

    ''' <summary>
    ''' Discards pending work without touching the database. SaveChanges also calls this after a
    ''' successful commit.
    ''' </summary>
    Public Sub ClearChanges() Implements ISyncMastersRepository.ClearChanges
      _changedMasters.Clear()
      _deletedMasters.Clear()
      _newMasters.Clear()
    End Sub

    Public Sub SaveChanges() Implements ISyncMastersRepository.SaveChanges
      ' Nothing pending means no context is created at all.
      If _changedMasters.Count = 0 AndAlso _deletedMasters.Count = 0 AndAlso _newMasters.Count = 0 Then Exit Sub

      Using context = _contextFactory.Invoke
        ' Opening the connection explicitly keeps it open for the whole context lifetime. The
        ' lookup queries and the final commit therefore share one connection.
        context.Database.Connection.Open()
        SaveChanges(context)
        context.SaveChanges()
        ' Reached only if the commit did not throw. On failure the pending sets survive, so the
        ' caller can retry or clear them.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Stages changes into a context supplied by the caller without committing or clearing. That
    ''' caller must call context.SaveChanges and then ClearChanges itself, otherwise the same
    ''' changes would be staged again next time.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedMasters.Count > 0 Then SaveChangedMasters(context)
      If _deletedMasters.Count > 0 Then SaveDeletedMasters(context)
      If _newMasters.Count > 0 Then SaveNewMasters(context)
    End Sub

    ''' <summary>
    ''' Loads the tracked rows for all changed UIDs in one query, keyed by UID. Each property is
    ''' then overwritten, and the context writes the updates on commit.
    ''' </summary>
    Private Sub SaveChangedMasters(context As Entities)
      Dim changedMastersIds = _changedMasters.Select(Function(x) x.SyncMasterUID)
      Dim existingMasters = (From x In context.SyncMastersSet
                             Where changedMastersIds.Contains(x.SyncMasterUID)).ToDictionary(Function(x) x.SyncMasterUID, Function(x) x)
      Dim existingMaster As SyncMasters = Nothing

      For Each changedMaster In _changedMasters
        ' A changed master with no stored row is skipped silently. This covers a master that is
        ' also pending insertion.
        If Not existingMasters.TryGetValue(changedMaster.SyncMasterUID, existingMaster) Then Continue For

        existingMaster.DatenbankName = changedMaster.DatabaseName
        existingMaster.DatenbankPasswort = changedMaster.DatabasePassword
        existingMaster.DatenbankServer = changedMaster.DatabaseServer
        existingMaster.DatenbankServerVersion = changedMaster.DatabaseServerVersion
        existingMaster.DatenbankUser = changedMaster.DatabaseUser
        existingMaster.EingerichtetAm = changedMaster.InstalledAt
        existingMaster.EingerichtetDurch = changedMaster.InstallerUID
        existingMaster.ErstelltAm = changedMaster.CreatedAt
        existingMaster.ErstelltDurch = changedMaster.CreatorUID
        existingMaster.GeändertAm = changedMaster.ChangedAt
        existingMaster.GeändertDurch = changedMaster.ChangedByUID
        existingMaster.KundeUID = changedMaster.CustomerUID
        existingMaster.MomentaufnahmeIstKomprimiert = changedMaster.SnapshotIsCompressed
        existingMaster.MomentaufnahmeOrdner = changedMaster.SnapshotFolder
        existingMaster.MomentaufnahmeVirtuellesVerzeichnis = changedMaster.SnapshotVirtualFolder
        existingMaster.NutzungAb = changedMaster.UsedFrom
        existingMaster.NutzungBis = changedMaster.UsedUntil
        ' Assigns the same UID that was used to find the row, so the key is unchanged.
        existingMaster.SyncMasterUID = changedMaster.SyncMasterUID
        existingMaster.VeröffentlichungsName = changedMaster.PublicationName
        existingMaster.VeröffentlichungsPasswort = changedMaster.PublicationPassword
        existingMaster.VeröffentlichungsServer = changedMaster.PublicationServer
        existingMaster.VeröffentlichungsUser = changedMaster.PublicationUser
        existingMaster.WebLogin = changedMaster.WebLogin
        existingMaster.WebPasswort = changedMaster.WebPassword
        existingMaster.WebUrl = changedMaster.WebUrl
      Next
    End Sub

    ''' <summary>
    ''' Rows must be loaded and tracked before RemoveRange can mark them. Queued UIDs with no stored
    ''' row are simply ignored.
    ''' </summary>
    Private Sub SaveDeletedMasters(context As Entities)
      context.SyncMastersSet.RemoveRange((From x In context.SyncMastersSet
                                          Where _deletedMasters.Contains(x.SyncMasterUID)).ToList)
    End Sub

    ''' <summary>
    ''' Builds one new entity per pending master. The UID is copied from the model as is, so the
    ''' caller supplies the key.
    ''' </summary>
    Private Sub SaveNewMasters(context As Entities)
      Dim insertValues = From x In _newMasters
                         Select New SyncMasters With {.DatenbankName = x.DatabaseName,
                                                      .DatenbankPasswort = x.DatabasePassword,
                                                      .DatenbankServer = x.DatabaseServer,
                                                      .DatenbankServerVersion = x.DatabaseServerVersion,
                                                      .DatenbankUser = x.DatabaseUser,
                                                      .EingerichtetAm = x.InstalledAt,
                                                      .EingerichtetDurch = x.InstallerUID,
                                                      .ErstelltAm = x.CreatedAt,
                                                      .ErstelltDurch = x.CreatorUID,
                                                      .GeändertAm = x.ChangedAt,
                                                      .GeändertDurch = x.ChangedByUID,
                                                      .KundeUID = x.CustomerUID,
                                                      .MomentaufnahmeIstKomprimiert = x.SnapshotIsCompressed,
                                                      .MomentaufnahmeOrdner = x.SnapshotFolder,
                                                      .MomentaufnahmeVirtuellesVerzeichnis = x.SnapshotVirtualFolder,
                                                      .NutzungAb = x.UsedFrom,
                                                      .NutzungBis = x.UsedUntil,
                                                      .SyncMasterUID = x.SyncMasterUID,
                                                      .VeröffentlichungsName = x.PublicationName,
                                                      .VeröffentlichungsPasswort = x.PublicationPassword,
                                                      .VeröffentlichungsServer = x.PublicationServer,
                                                      .VeröffentlichungsUser = x.PublicationUser,
                                                      .WebLogin = x.WebLogin,
                                                      .WebPasswort = x.WebPassword,
                                                      .WebUrl = x.WebUrl
                         }
      ' AddRange enumerates the projection here, and the rows are inserted when the context is
      ' committed.
      context.SyncMastersSet.AddRange(insertValues)
    End Sub

  End Class
End Namespace
