' Describes a file with a read-only id and path value, plus editable names, extension and bytes.
Namespace Documents.IO
Public Interface IFile
    ReadOnly Property Id() As Guid
    Property Name() As String
    Property Filename() As String
    Property Extension() As String
    Property Data() As Byte()
    ReadOnly Property PathRepresentationValue() As String
End Interface
End Namespace
