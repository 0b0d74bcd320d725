' Supplies the document IO adapter to consumers that need one.
Namespace Documents.IO
    Public Interface IDocumentIOAdapterComponent
        Function GetDocumentIOAdapter() As IDocumentIOAdapter
    End Interface
End Namespace
