' Declares listing the available ExportProvider instances as a sequence.
Imports Models.Reports

Namespace Reports
Public Interface IGetExportProvidersCommand

    Function GetExportProvider() As IEnumerable(Of ExportProvider)

End Interface
End Namespace
