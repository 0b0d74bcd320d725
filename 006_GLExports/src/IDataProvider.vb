' Contract for sources that turn an export definition into string rows.
Imports GLExports.Exporters

Public Interface IDataProvider
    Function GetExportData(definition As Export, progressListener As ProgressListener) As List(Of List(Of String))
End Interface
