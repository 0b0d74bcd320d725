' Contract for batches with the usual pending-change calls. Batches are read either all at once or
' filtered by company ids and a single year.
Imports Models.Settlements

Namespace Settlements

    Public Interface IBatchesRepository

        Sub Add(ByVal settlement As Batch)
        Sub Delete(ByVal settlement As Batch)

        Sub MarkAsChanged(ByVal settlement As Batch)
        Function GetBatches() As IList(Of Batch)

        Function GetBatches(ByVal companies As IEnumerable(Of Guid), ByVal year As Integer) As IList(Of Batch)

        Sub ClearChanges()


    End Interface

End Namespace
