' Exposes the document type extension command to components that need it.
Namespace Documents
    Public Interface IGetCreateDocumentTypeExtensionCommandComponent
        Function GetGetCreateDocumentTypeExtensionCommand() As IGetCreateDocumentTypeExtensionCommand
    End Interface
End Namespace
