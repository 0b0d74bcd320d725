' Contract for exporters that write rows of strings for an export definition.
Namespace Exporters
    ''' <summary>
    ''' Receives the current step with done and total counts.
    ''' </summary>
    Public Delegate Sub ProgressListener(currentProcess As ExportSteps, done As Integer, total As Integer)

    Public Interface IExporter

        ReadOnly Property Type As ExporterTypes

        Sub ExportData(definition As Export,
                       data As List(Of List(Of String)),
                       Optional progressListener As ProgressListener = Nothing)
    End Interface
End Namespace
