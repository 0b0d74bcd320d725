' Lists the document kinds that can be created; IGetCreateDocumentTypeExtensionCommand takes these
' values to look up a file extension.
Namespace Documents
    Public Enum CreatableDocumentTypes
        Diagramm
        Table
        Text
    End Enum
End Namespace
