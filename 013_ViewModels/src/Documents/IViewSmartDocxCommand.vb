' Shows a SmartDocx document for a link type and a linked id.
Namespace Documents
    Public Interface IViewSmartDocxCommand

        Sub ViewSmartDocx(linkTyp As HumanResourcesEnums.SmartDocxDataSourceTyp, linkId As Guid)

    End Interface
End Namespace
