' Holds one protocol record: when and by whom it was created, and the object it links to (type,
' UID, name). It also holds its title and text, sort position, the writer's type, name, short
' name, image and optional UID, and its visibility, output and internal/external classification.
Imports HumanResourcesEnums

Namespace Common
    Public Class Protocol
        Public Property ProtocolUID As Guid
        Public Property CreatedAt As Date?
        Public Property CreatorUID As Guid
        Public Property LinkType As ProtokollLinkTypen
        Public Property LinkUID As Guid
        Public Property LinkName As String
        Public Property SortId As Integer
        Public Property Text As String
        Public Property Titel As String
        Public Property WriterType As ProtokollVerfasserTypen
        Public Property WriterName As String
        Public Property WriterImage As Byte()
        Public Property WriterShortname As String
        Public Property WriterUID As Guid?
        Public Property Visibility As Sichtbarkeitslevel
        Public Property Output As ProtokollAusgabe
        Public Property InterExtern As ProtokollInternExtern

    End Class
End Namespace
