' Lists directory backends; its only member is LocalFileSystem, at 0.
Namespace Documents.IO
Public Enum DirectoryTyp As Integer
    LocalFileSystem = 0
End Enum
End Namespace
