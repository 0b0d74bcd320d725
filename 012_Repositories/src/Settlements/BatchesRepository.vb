' Holds pending inserts, updates and deletions of settlement batches in memory and writes them
' into a caller-supplied Entities context. Reads create their own short-lived context, join batch
' rows with company rows, map them into Batch objects and then merge in the pending batches.
' Database rows whose ids are pending as changed or deleted are left out, so an edited batch is
' returned once, from memory. The three pending sets are shared by every method; SaveChanges only
' stages them on the given context, and committing that context and calling ClearChanges are left
' to the caller.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Settlements

Namespace Settlements
    Public Class BatchesRepository
        Implements IBatchesRepository

        ''' <summary>
        ''' Used only for reads: each GetDbBatches call invokes it and disposes the context it
        ''' returns.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Batches edited after loading, held as objects so their current values can be copied onto
        ''' the database rows at save time.
        ''' </summary>
        Private _changedBatches As New HashSet(Of Batch)()
        ''' <summary>
        ''' Deletions need only the key, so ids are stored instead of objects.
        ''' </summary>
        Private _deletedBatches As New HashSet(Of Guid)()
        Private _newBatches As New HashSet(Of Batch)()

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(batch As Batch) Implements IBatchesRepository.Add
            ' Null and repeated additions are ignored, so a batch is inserted at most once.
            If batch IsNot Nothing AndAlso Not _newBatches.Contains(batch) Then
                _newBatches.Add(batch)
            End If
        End Sub

        Public Sub Delete(batch As Batch) Implements IBatchesRepository.Delete
            ' A batch that was only added and never saved is dropped from the pending inserts, so
            ' no delete reaches the database. A stored batch is queued by id. Either way it leaves
            ' the changed set, so it is neither updated nor returned by reads.
            If batch IsNot Nothing AndAlso Not _deletedBatches.Contains(batch.Id) Then
                If _newBatches.Contains(batch) Then
                    _newBatches.Remove(batch)
                Else
                    _deletedBatches.Add(batch.Id)
                End If
                _changedBatches.Remove(batch)
            End If
        End Sub

        Public Sub MarkAsChanged(batch As Batch) Implements IBatchesRepository.MarkAsChanged
            ' New batches are skipped because the insert already writes their current values.
            If batch IsNot Nothing AndAlso
               Not _newBatches.Contains(batch) AndAlso
               Not _changedBatches.Contains(batch) Then
                _changedBatches.Add(batch)
            End If
        End Sub

        Function GetBatches() As IList(Of Batch) Implements IBatchesRepository.GetBatches
            ' Database rows exclude changed and deleted ids, so appending the pending changed and
            ' new batches gives each batch once.
            Dim batches As List(Of Batch) = GetDbBatches(Function(x) True)
            Dim modifiedBatches = _changedBatches.Union(_newBatches)
            batches.AddRange(modifiedBatches)
            Return batches
        End Function

        Function GetBatches(companies As IEnumerable(Of Guid), year As Integer) As IList(Of Batch) Implements IBatchesRepository.GetBatches
            ' The year is the interval from January 1 to December 31. A batch overlaps it unless
            ' it starts after the end or ends before the start. For example, a batch running from
            ' December of the previous year into January is kept.
            Dim intervalStart As New Date(year, 1, 1)
            Dim intervalEnd As New Date(year, 12, 31)
            ' The filter is an expression over the entity columns, so it runs in the database
            ' query.
            Dim batches As List(Of Batch) = GetDbBatches(Function(x) companies.Contains(x.FirmaUID) AndAlso
                                                                     Not (x.Von > intervalEnd OrElse
                                                                          x.Bis < intervalStart))
            ' The same overlap test is applied in memory to pending batches, using the Batch
            ' property names.
            batches.AddRange(_newBatches.Where(Function(x) companies.Contains(x.CompanyId) AndAlso
                                                           Not (x.IntervalStart > intervalEnd OrElse
                                                                x.IntervalEnd < intervalStart)))
            batches.AddRange(_changedBatches.Where(Function(x) companies.Contains(x.CompanyId) AndAlso
                                                               Not (x.IntervalStart > intervalEnd OrElse
                                                                    x.IntervalEnd < intervalStart)))
            Return batches
        End Function

        ''' <summary>
        ''' Because the query is an expression, it is translated and run by the database rather than
        ''' evaluated in memory.
        ''' </summary>
        Private Function GetDbBatches(query As Expression(Of Func(Of Abrechnungsläufe, Boolean))) As List(Of Batch)

            Using context As Entities = _contextFactory.Invoke()
                ' Changed batches are replaced by their in-memory versions and deleted ones are
                ' hidden, so both id sets are removed from the result.
                Dim excludedBatchIds = _changedBatches.Select(Function(x) x.Id).Union(_deletedBatches)
                ' The inner join drops any batch whose company row is missing. The exclusion
                ' filter is applied to the projected ids within the same query before ToList runs
                ' it.
                Return (From batch In context.AbrechnungsläufeSet.Where(query)
                        Join company In context.FST_FirmenSet On batch.FirmaUID Equals company.FirmaUID
                        Select New Batch With
                               {
                                   .CompanyId = batch.FirmaUID,
                                   .CompanyClientNumber = company.Mandantennummer,
                                   .CompanyName = company.Bezeichnung,
                                   .CompanyTaxConsultantNumber = company.Steuernummer,
                                   .CreatedAt = batch.ErstelltAm,
                                   .CreatorId = batch.ErstellerUID,
                                   .CreatorShortname = batch.ADR_Beschäftigungen.ADR.Rufname,
                                   .Description = batch.Beschreibung,
                                   .Id = batch.AbrechnungslaufUID,
                                   .IntervalEnd = batch.Bis,
                                   .IntervalStart = batch.Von,
                                   .Name = batch.Bezeichnung,
                                   .State = CType(batch.Status, AbrechnungslaufStatuswerte),
                                   .TypeId = batch.TypUID,
                                   .ExportMonth = batch.Exportmonat,
                                   .ExportYear = batch.Exportjahr
                                   }).Where(Function(b) Not excludedBatchIds.Contains(b.Id)).ToList()
            End Using

        End Function

        ''' <summary>
        ''' Discards all pending work. After a save, this is what stops the same changes from being
        ''' applied again.
        ''' </summary>
        Public Sub ClearChanges() Implements IBatchesRepository.ClearChanges
            _changedBatches.Clear()
            _deletedBatches.Clear()
            _newBatches.Clear()
        End Sub

        ''' <summary>
        ''' Applies updates, then deletions, then inserts, each only when its set is not empty.
        ''' Delete removes a batch from the changed set, so an update and a delete for one batch are
        ''' not normally staged together.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedBatches.Count > 0 Then
                SaveChangedBatches(context)
            End If
            If _deletedBatches.Count > 0 Then
                SaveDeletedBatches(context)
            End If
            If _newBatches.Count > 0 Then
                SaveNewBatches(context)
            End If
        End Sub

        ''' <summary>
        ''' Loads the tracked rows for all changed ids in one query, keyed by id. A changed batch
        ''' whose row no longer exists is skipped without error.
        ''' </summary>
        Private Sub SaveChangedBatches(context As Entities)
            Dim changedBatchIds = _changedBatches.Select(Function(x) x.Id)
            Dim dbChangedBatches = context.AbrechnungsläufeSet.Where(Function(x) changedBatchIds.Contains(x.AbrechnungslaufUID)) _
                                                              .ToDictionary(Function(x) x.AbrechnungslaufUID, Function(x) x)
            Dim dbChangedBatch As Abrechnungsläufe = Nothing
            For Each modifiedBatch As Batch In _changedBatches
                ' Every mapped column except the key is overwritten, so the whole in-memory state
                ' wins over the stored row.
                If dbChangedBatches.TryGetValue(modifiedBatch.Id, dbChangedBatch) Then
                    dbChangedBatch.Beschreibung = modifiedBatch.Description
                    dbChangedBatch.Bezeichnung = modifiedBatch.Name
                    dbChangedBatch.Bis = modifiedBatch.IntervalEnd
                    dbChangedBatch.ErstellerUID = modifiedBatch.CreatorId
                    dbChangedBatch.ErstelltAm = modifiedBatch.CreatedAt
                    dbChangedBatch.Exportjahr = modifiedBatch.ExportYear
                    dbChangedBatch.Exportmonat = modifiedBatch.ExportMonth
                    dbChangedBatch.FirmaUID = modifiedBatch.CompanyId
                    dbChangedBatch.Status = modifiedBatch.State
                    dbChangedBatch.TypUID = modifiedBatch.TypeId
                    dbChangedBatch.Von = modifiedBatch.IntervalStart
                End If
            Next
        End Sub

        Private Sub SaveDeletedBatches(context As Entities)
            ' The rows are loaded first because RemoveRange works on entities the context is
            ' tracking.
            Dim dbDeletedBatches = context.AbrechnungsläufeSet.Where(Function(x) _deletedBatches.Contains(x.AbrechnungslaufUID)).ToList()
            context.AbrechnungsläufeSet.RemoveRange(dbDeletedBatches)
        End Sub

        Private Sub SaveNewBatches(context As Entities)
            ' The key comes from the Batch, so ids are set by the caller rather than by the
            ' database. The projection is lazy and is enumerated when AddRange runs.
            Dim dbNewBatches As IEnumerable(Of Abrechnungsläufe) = _newBatches.Select(Function(batch)
                                                                                          Return New Abrechnungsläufe() With {
                                                                                              .AbrechnungslaufUID = batch.Id,
                                                                                              .Beschreibung = batch.Description,
                                                                                              .Bezeichnung = batch.Name,
                                                                                              .Bis = batch.IntervalEnd,
                                                                                              .ErstellerUID = batch.CreatorId,
                                                                                              .ErstelltAm = batch.CreatedAt,
                                                                                              .Exportjahr = batch.ExportYear,
                                                                                              .Exportmonat = batch.ExportMonth,
                                                                                              .FirmaUID = batch.CompanyId,
                                                                                              .Status = batch.State,
                                                                                              .TypUID = batch.TypeId,
                                                                                              .Von = batch.IntervalStart}
                                                                                      End Function)
            context.AbrechnungsläufeSet.AddRange(dbNewBatches)
        End Sub

    End Class
End Namespace
