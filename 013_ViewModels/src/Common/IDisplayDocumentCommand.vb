' Shows a document viewer for the given file name.
Namespace Common
    Public Interface IDisplayDocumentCommand

        Sub ShowDocumentViewer(fileName As String)

    End Interface
End Namespace
