' Contract for per-model export options. Both reads are asynchronous: one returns every option
' set, the other only those for the given model ids. Edits stay queued until cleared.
Namespace Settlements

    Public Interface IExportOptionsRepository

        Sub Add(ByVal options As ModelExportOptions)
        Sub Delete(ByVal options As ModelExportOptions)
        Sub MarkAsChanged(ByVal options As ModelExportOptions)
        Sub ClearChanges()
        Function GetAllExportOptionsAsync() As Task(Of IList(Of ModelExportOptions))
        Function GetExportOptionsAsync(ByVal modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of ModelExportOptions))

    End Interface

End Namespace
