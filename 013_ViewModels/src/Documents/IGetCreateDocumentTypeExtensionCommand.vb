' Returns the file extension string for a CreatableDocumentTypes value.
Namespace Documents
    Public Interface IGetCreateDocumentTypeExtensionCommand
        Function GetExtension(type As CreatableDocumentTypes) As String
    End Interface
End Namespace
