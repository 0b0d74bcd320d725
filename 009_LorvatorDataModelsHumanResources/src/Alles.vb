''' <summary>
''' Shared data-model settings. Metadata is built from DataModelName once, at module initialization,
''' so reassigning DataModelName later does not change Metadata.
''' </summary>
Public Module Alles
    Public DataModelName As String = "HumanResourcesDataModel"
    Public Metadata As String = "res://*/" + DataModelName + ".csdl|res://*/" + DataModelName + ".ssdl|res://*/" + DataModelName + ".msl"

    Public DataModelVersion As Version = My.Application.Info.Version
    Public SchemaVersion As Integer = 1447
End Module
