' Holds one Vorgabe that links a Lohnart to a Firma, Betrieb, Abteilung and Mitarbeitergruppe,
' each held both as a UID and as a navigation reference, with an optional validity range.
Imports Lorvator.Enums

Public Class FST_LohnartenVorgaben

    Public Property VorgabeUID As Guid
    Public Property LohnartUID As Guid
    Public Property FirmaUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property MitarbeitergruppeUID As Guid
    Public Property Mitarbeiterkategorie As Nullable(Of Integer)
    ''' <summary>
    ''' Either bound may be Nothing. The class stores both as given and does not compare them.
    ''' </summary>
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Lohnarten As FST_Lohnarten
    Public Overridable Property FST_Mitarbeitergruppen As FST_Mitarbeitergruppen


End Class
