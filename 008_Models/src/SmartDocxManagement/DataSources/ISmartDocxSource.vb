' Describes a document data source by an enum kind and a CLR Type, and hands its data back as a
' non-generic IEnumerable.
Imports HumanResourcesEnums

Namespace SmartDocxManagement.DataSources

    Public Interface ISmartDocxSource

        ReadOnly Property DataSourceTyp As SmartDocxDataSourceTyp
        ReadOnly Property DataSourceType As Type
        Function GetDataSource() As System.Collections.IEnumerable

    End Interface

End Namespace
