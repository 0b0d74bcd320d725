' Holds one dated special day with a title, short code, colour, visibility level and note. It is
' tied by key to an organisation, firm, region, establishment, department and creator, and
' optionally to a status, with a matching reference property for each related record.
Imports System

Partial Public Class BesondereTage

    Public Property TagUID As System.Guid
    Public Property OrganisationUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property RegionUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property ErstellerUID As System.Guid
    ''' <summary>
    ''' Only the status key is nullable; every other key is a plain Guid and holds Guid.Empty until
    ''' it is set.
    ''' </summary>
    Public Property StatusUID As Nullable(Of System.Guid)
    Public Property Datum As Date
    Public Property Titel As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Organisationen As FST_Organisationen
    Public Overridable Property FST_Regionen As FST_Regionen
    Public Overridable Property Statuswerte As Statuswerte

End Class
