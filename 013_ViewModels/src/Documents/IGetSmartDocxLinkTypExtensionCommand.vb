' Returns an extension string for a SmartDocxDataSourceTyp value.
Namespace Documents
    Public Interface IGetSmartDocxLinkTypExtensionCommand

        Function GetExtension(typ As HumanResourcesEnums.SmartDocxDataSourceTyp) As String

    End Interface
End Namespace
