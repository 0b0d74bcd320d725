' Keeps a unit of work for system access records. Adds, edits and deletions are held in three
' in-memory sets until SaveChanges writes them to the database through a fresh Entities context.
' Reads merge those pending sets over the stored rows, so callers see their unsaved edits.
' ClearChanges empties the sets after a successful save or to discard pending work.
Imports System.Data.Entity

Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Class SystemAccessesRepository
        Implements ISystemAccessesRepository

        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Accesses marked as edited; their values replace the stored row on read and on save.
        ''' </summary>
        Private _changedAccesses As New HashSet(Of SystemAccess)
        ''' <summary>
        ''' Keys queued for removal; these rows are hidden from reads until saved.
        ''' </summary>
        Private _deletedAccesses As New HashSet(Of Guid)
        ''' <summary>
        ''' Accesses that are not yet stored; they are inserted on save.
        ''' </summary>
        Private _newAccesses As New HashSet(Of SystemAccess)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        Public Sub Add(access As SystemAccess) Implements ISystemAccessesRepository.Add
            If access Is Nothing OrElse _newAccesses.Contains(access) Then Return

            _newAccesses.Add(access)
        End Sub

        ''' <summary>
        ''' An access that was only added is dropped from the pending inserts and nothing reaches
        ''' the database. Otherwise its key is queued for removal. Removing it from the edited set
        ''' stops a later save from updating a row that is being deleted.
        ''' </summary>
        Public Sub Delete(access As SystemAccess) Implements ISystemAccessesRepository.Delete
            If access Is Nothing Then Return

            If _newAccesses.Contains(access) Then
                _newAccesses.Remove(access)
            Else
                _deletedAccesses.Add(access.AccessUID)
            End If

            _changedAccesses.Remove(access)
        End Sub

        Public Sub DeleteRange(accesses As IEnumerable(Of SystemAccess)) Implements ISystemAccessesRepository.DeleteRange
            If accesses Is Nothing Then Return

            For Each access In accesses
                Delete(access)
            Next
        End Sub

        Public Sub MarkAsChanged(access As SystemAccess) Implements ISystemAccessesRepository.MarkAsChanged
            If access Is Nothing OrElse _changedAccesses.Contains(access) Then Return

            _changedAccesses.Add(access)
        End Sub

        Public Function GetAccess(id As Guid) As SystemAccess Implements ISystemAccessesRepository.GetAccess
            ' Pending copies are checked before the database so an unsaved edit wins over the
            ' stored values.
            Dim access = _changedAccesses.FirstOrDefault(Function(x) x.AccessUID = id)
            If access Is Nothing Then access = _newAccesses.FirstOrDefault(Function(x) x.AccessUID = id)

            ' A queued deletion returns Nothing without a database round trip.
            If access Is Nothing AndAlso Not _deletedAccesses.Contains(id) Then
                Using context = _contextFactory.Invoke()
                    access = GetAccesses(context).FirstOrDefault(Function(x) x.AccessUID = id)
                End Using
            End If

            Return access
        End Function

        Public Function GetAccesses(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SystemAccess) _
            Implements ISystemAccessesRepository.GetAccesses

            If systemIds Is Nothing Then Return New SystemAccess() {}

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' Stored rows that are edited or deleted are filtered out, so each key appears at
                ' most once. For example, with systems {S1}, stored A1 and A2, A1 edited, A2
                ' deleted and new A3 on S1, the result is the pending A1 and A3.
                Dim forbiddenUIDs = _changedAccesses.Select(Function(x) x.AccessUID).Union(_deletedAccesses)
                Dim fromDb = GetAccesses(context).Where(Function(x) systemIds.Contains(x.SystemUID) _
                    AndAlso Not forbiddenUIDs.Contains(x.AccessUID)).ToList()

                fromDb.AddRange(_changedAccesses.Union(_newAccesses).Where(Function(x) systemIds.Contains(x.SystemUID) _
                    AndAlso Not _deletedAccesses.Contains(x.AccessUID)))

                Return fromDb
            End Using
        End Function

        ''' <summary>
        ''' Returns a query, not a list, so callers' Where and FirstOrDefault run in the database
        ''' rather than in memory.
        ''' </summary>
        Private Function GetAccesses(context As Entities) As IQueryable(Of SystemAccess)
            Return context.SystemZugangSet.Select(Function(x) New SystemAccess With {
                .AccessUID = x.ZugangUID,
                .Address = x.Adresse,
                .Group = x.Gruppe,
                .IsService = x.IstService,
                .Name = x.Bezeichnung,
                .Password = x.Passwort,
                .ServerInfo = x.ServerInfo,
                .SortId = x.SortId,
                .SystemUID = x.SystemUID,
                .Via = x.ViaInfo})
        End Function

        Public Sub ClearChanges() Implements ISystemAccessesRepository.ClearChanges
            _changedAccesses.Clear()
            _deletedAccesses.Clear()
            _newAccesses.Clear()
        End Sub

        Public Sub SaveChanges() Implements ISystemAccessesRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                ' Opening the connection up front keeps the update, delete and insert steps on one
                ' connection until the context is disposed.
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()

                ' Pending sets are cleared only after context.SaveChanges returns; if it throws,
                ' they stay intact so the save can be retried.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages pending work on a caller's context without committing or clearing. This lets
        ''' several repositories share one context.SaveChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedAccesses.Count > 0 Then SaveChangedAccesses(context)
            If _deletedAccesses.Count > 0 Then SaveDeletedAccesses(context)
            If _newAccesses.Count > 0 Then SaveNewAccesses(context)
        End Sub

        Private Sub SaveChangedAccesses(context As Entities)
            Dim changedIds = _changedAccesses.Select(Function(x) x.AccessUID)
            ' Loads the tracked entities for all edited keys in one query; the context then
            ' detects the copied values as changes.
            Dim changedDict = context.SystemZugangSet.Where(Function(x) changedIds.Contains(x.ZugangUID)) _
                .ToDictionary(Function(x) x.ZugangUID, Function(x) x)
            Dim changedDbAccess As SystemZugang = Nothing

            For Each changedAccess In _changedAccesses
                ' An edited access with no stored row is skipped without an error.
                If changedDict.TryGetValue(changedAccess.AccessUID, changedDbAccess) Then
                    changedDbAccess.Adresse = changedAccess.Address
                    changedDbAccess.Bezeichnung = changedAccess.Name
                    changedDbAccess.Gruppe = changedAccess.Group
                    changedDbAccess.IstService = changedAccess.IsService
                    changedDbAccess.Passwort = changedAccess.Password
                    changedDbAccess.ServerInfo = changedAccess.ServerInfo
                    changedDbAccess.SortId = changedAccess.SortId
                    changedDbAccess.SystemUID = changedAccess.SystemUID
                    changedDbAccess.ViaInfo = changedAccess.Via
                    changedDbAccess.ZugangUID = changedAccess.AccessUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedAccesses(context As Entities)
            ' The rows are loaded and marked for removal here; the actual deletes run on
            ' context.SaveChanges.
            context.SystemZugangSet.RemoveRange(context.SystemZugangSet _
                .Where(Function(x) _deletedAccesses.Contains(x.ZugangUID)))
        End Sub

        Private Sub SaveNewAccesses(context As Entities)
            ' Maps each pending access to a new entity, including its existing AccessUID as the
            ' key.
            Dim dbNewAccesses As IEnumerable(Of SystemZugang) = _newAccesses.Select(Function(x) New SystemZugang With {
                .Adresse = x.Address,
                .Bezeichnung = x.Name,
                .Gruppe = x.Group,
                .IstService = x.IsService,
                .Passwort = x.Password,
                .ServerInfo = x.ServerInfo,
                .SortId = x.SortId,
                .SystemUID = x.SystemUID,
                .ViaInfo = x.Via,
                .ZugangUID = x.AccessUID})

            context.SystemZugangSet.AddRange(dbNewAccesses)
        End Sub
    End Class
End Namespace
