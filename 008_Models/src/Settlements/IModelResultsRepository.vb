' Contract for model results. AddRange queues many results in one call, and GetResults returns the
' results belonging to one batch id.
Namespace Settlements

    Public Interface IModelResultsRepository

        Sub Add(ByVal result As ModelResult)
        Sub AddRange(ByVal models As IEnumerable(Of ModelResult))
        Sub Delete(ByVal result As ModelResult)
        Sub MarkAsChanged(ByVal result As ModelResult)
        Sub ClearChanges()

        Function GetResults(ByVal batchId As Guid) As IEnumerable(Of ModelResult)

    End Interface

End Namespace
