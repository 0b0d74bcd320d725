' Reads local files from one path, from a list of paths or from a whole folder, and deletes,
' checks for or opens a single file by its path string.
Namespace Documents.IO
    Public Interface IFileIOAdapter

        Function Read(path As String) As Models.Documents.IO.LocalFile

        Function Read(paths As IEnumerable(Of String)) As IList(Of Models.Documents.IO.LocalFile)

        Function ReadFolder(folderPath As String) As IList(Of Models.Documents.IO.LocalFile)

        Function Delete(file As String) As Boolean

        Function CheckExists(file As String) As Boolean

        Sub OpenInDefaultProgramm(file As String)

    End Interface
End Namespace
