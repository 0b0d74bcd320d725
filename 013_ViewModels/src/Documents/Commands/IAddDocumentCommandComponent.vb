' Exposes the add documents command; the document factory returns the same type.
Namespace Documents.Commands
    Public Interface IAddDocumentCommandComponent

        Function GetAddDocumentCommand() As IAddDocumentsCommand

    End Interface
End Namespace
