''' <summary>
''' Plain data holder with no constructor or logic; its Betrieb, department and document-type keys
''' sit beside Overridable reference properties, and Storno flags the row.
''' </summary>
Public Class FST_Vorschlagsgruppen
    Public Property VorschlagsgruppeUID As Guid
    Public Property VorschlagsgruppeId As Int32
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Int32
    Public Property Farbe As Int32
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property DokumentArtUID As Guid
    Public Property Storno As Boolean

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_DokumentArten As FST_DokumentArten
End Class
