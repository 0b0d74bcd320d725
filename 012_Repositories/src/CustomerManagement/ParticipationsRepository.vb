' Buffers edits to customer participations in memory and writes them to the database in one batch.
' Add, Delete and MarkAsChanged only record intent in three sets: new participations, changed
' participations, and the IDs of deleted ones. GetParticipations merges database rows with these
' pending edits, so callers see unsaved state. SaveChanges takes a fresh context from the factory,
' applies updates, then deletions, then inserts, commits, and clears the buffers. The overload
' taking a context applies the edits without committing or clearing them.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Class ParticipationsRepository
        Implements IParticipationsRepository

#Region "Fields"

        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        Private _changedParticipations As New HashSet(Of CustomerParticipation)
        ''' <summary>
        ''' Holds IDs rather than objects, so rows can be removed by key without keeping the
        ''' original instances.
        ''' </summary>
        Private _deletedParticipations As New HashSet(Of Guid)
        Private _newParticipations As New HashSet(Of CustomerParticipation)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The factory is invoked once per query or save, so each call works in its own context,
        ''' which is disposed at the end of the call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
        End Sub

#End Region

#Region "Methods"

        'Public Methods

        Public Sub Add(participation As CustomerParticipation) Implements IParticipationsRepository.Add
            ' Null and already-queued participations are ignored.
            If participation Is Nothing OrElse _newParticipations.Contains(participation) Then
                Return
            End If

            _newParticipations.Add(participation)
        End Sub

        Public Sub Delete(participation As CustomerParticipation) Implements IParticipationsRepository.Delete
            If participation Is Nothing Then
                Return
            End If

            ' An unsaved participation has no database row, so deleting it only drops it from the
            ' insert queue; otherwise its ID is queued for removal.
            If _newParticipations.Contains(participation) Then
                _newParticipations.Remove(participation)
            Else
                _deletedParticipations.Add(participation.ParticipationUID)
            End If

            ' Drops any pending update, so a deleted participation is not also written back.
            _changedParticipations.Remove(participation)
        End Sub

        Public Sub MarkAsChanged(participation As CustomerParticipation) Implements IParticipationsRepository.MarkAsChanged
            If participation Is Nothing OrElse _changedParticipations.Contains(participation) Then
                Return
            End If

            _changedParticipations.Add(participation)
        End Sub

        Public Function GetParticipations(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerParticipation) Implements IParticipationsRepository.GetParticipations
            If customerIds Is Nothing Then
                Return New CustomerParticipation() {}
            End If

            Using context = _contextFactory.Invoke

                ' Changed participations are supplied from memory and deleted ones must disappear,
                ' so both are excluded from the database query.
                Dim p_LoadedIDs = _changedParticipations.Select(Function(x) x.ParticipationUID).Union(_deletedParticipations)

                Dim p_LoadedParticipations = (From x In context.KundenTeilnahmenSet Join y In context.KundenaktionenSet _
                                               On x.AktionUID Equals y.AktionUID _
                                                    Where customerIds.Contains(x.KundeUID) AndAlso Not p_LoadedIDs.Contains(x.TeilnahmeUID) _
                                                    Select New CustomerParticipation With {.ActionDay = y.Datum, .ActionName = y.Bezeichnung, .ActionUID = x.AktionUID, .CustomerUID = x.KundeUID, .Note = x.Notiz, .ParticipationUID = x.TeilnahmeUID}).ToList

                ' Adds in-memory new and changed entries for the requested customers, skipping IDs
                ' queued for deletion. Example: if A was edited and B deleted, the query returns
                ' every row except A and B, and A is then added from memory.
                Dim p_newParticipations = (From x In _changedParticipations.Union(_newParticipations) Where customerIds.Contains(x.CustomerUID) AndAlso Not _deletedParticipations.Contains(x.ParticipationUID))

                p_LoadedParticipations.AddRange(p_newParticipations)

                Return p_LoadedParticipations

            End Using

        End Function

        Public Sub ClearChanges() Implements IParticipationsRepository.ClearChanges
            _changedParticipations.Clear()
            _deletedParticipations.Clear()
            _newParticipations.Clear()
        End Sub

        Public Sub SaveChanges() Implements IParticipationsRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection explicitly keeps one connection for the update queries
                ' and the final save.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Buffers are cleared only after the commit returns; if it throws, the pending
                ' edits remain.
                ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            If _changedParticipations.Count > 0 Then SaveChangedParticipations(context)
            If _deletedParticipations.Count > 0 Then SaveDeletedParticipations(context)
            If _newParticipations.Count > 0 Then SaveNewParticipations(context)
        End Sub

        Private Sub SaveChangedParticipations(context As Lorvator.DataModels.HumanResources.Entities)
            ' Changed entries that are also new are inserted with their current values by
            ' SaveNewParticipations, and entries queued for deletion are skipped.
            Dim p_PartsToSave = (From x In _changedParticipations.Except(_newParticipations) Where Not _deletedParticipations.Contains(x.ParticipationUID)).ToList
            Dim p_PartIDsToSave = (From x In p_PartsToSave Select x.ParticipationUID)
            Dim p_PartsFromDB = (From x In context.KundenTeilnahmenSet Where p_PartIDsToSave.Contains(x.TeilnahmeUID)).ToList

            For Each p_Part In p_PartsToSave
                Dim p_PartFromDB = (From x In p_PartsFromDB Where x.TeilnahmeUID = p_Part.ParticipationUID).FirstOrDefault

                ' A participation whose row no longer exists is skipped without error.
                If p_PartFromDB Is Nothing Then Continue For

                ' Only the action and the note are copied; the customer ID of an existing row is
                ' not changed.
                p_PartFromDB.AktionUID = p_Part.ActionUID
                p_PartFromDB.Notiz = p_Part.Note
            Next
        End Sub

        Private Sub SaveDeletedParticipations(context As Lorvator.DataModels.HumanResources.Entities)
            Dim p_PartsToRemove = (From x In context.KundenTeilnahmenSet Where _deletedParticipations.Contains(x.TeilnahmeUID)).ToList
            context.KundenTeilnahmenSet.RemoveRange(p_PartsToRemove)
        End Sub

        Private Sub SaveNewParticipations(context As Lorvator.DataModels.HumanResources.Entities)
            ' Participations with an empty ActionUID are not inserted, and SaveChanges still
            ' clears them from the queue afterwards.
            Dim p_PartsToInsert = (From x In _newParticipations Where x.ActionUID <> Guid.Empty Select
                                       New Lorvator.DataModels.HumanResources.KundenTeilnahmen With {
                                           .AktionUID = x.ActionUID,
                                           .KundeUID = x.CustomerUID,
                                           .Notiz = x.Note,
                                           .TeilnahmeUID = x.ParticipationUID
                                       })

            context.KundenTeilnahmenSet.AddRange(p_PartsToInsert)
        End Sub

#End Region

    End Class
End Namespace
