' Performs file-level work on a document: saving it, reading its data, deleting it, checking that
' it exists and opening it in the default program.
Imports Models.Documents.IO

Namespace Documents.IO
    Public Interface IDocumentIOAdapter

        Function Save(document As DocumentBase) As Boolean

        Sub ReadData(document As DocumentBase)

        Function Delete(document As DocumentBase) As Boolean

        Function CheckExists(document As DocumentBase) As Boolean

        Sub OpenInDefaultProgramm(document As DocumentBase)

    End Interface
End Namespace
