' Reads, saves and deletes export definitions as collections, so each call handles a batch.
Imports GLExports

Namespace Exports
	Public Interface IExportDefinitionsDataSource

		Sub DeleteExportDefinitions(exports As IEnumerable(Of Export))

        Function GetExportDefinitions() As IEnumerable(Of Export)

        Sub SaveExportDefinitions(exports As IEnumerable(Of Export))

    End Interface
End Namespace
