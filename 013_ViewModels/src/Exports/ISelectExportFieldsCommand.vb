' Picks fields from the offered name-value pairs and returns the chosen ones.
Imports Models.Common

Namespace Exports
	Public Interface ISelectExportFieldsCommand

		Function GetFields(selectableFields As IEnumerable(Of NameValuePair(Of Integer))) As IEnumerable(Of NameValuePair(Of Integer))

	End Interface
End Namespace
