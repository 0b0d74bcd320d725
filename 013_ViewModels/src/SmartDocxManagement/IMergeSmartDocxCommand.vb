' Merges a data source into a SmartDocx template given either as a string or as bytes, yielding a
' sequence of strings.
Imports Models.SmartDocxManagement.DataSources

Namespace SmartDocxManagement
    Public Interface IMergeSmartDocxCommand
        Function MergeSmartDocx(DataSource As ISmartDocxSource, Template As String) As IEnumerable(Of String)

        Function MergeSmartDocx(DataSource As ISmartDocxSource, Template As Byte()) As IEnumerable(Of String)
    End Interface
End Namespace
