' Displays a document asynchronously, so callers await the returned task.
Imports Models.Documents

Namespace Documents.Commands
    Public Interface IShowDocumentCommand

        Function ShowDocumentAsync(document As Document) As Task

    End Interface
End Namespace
