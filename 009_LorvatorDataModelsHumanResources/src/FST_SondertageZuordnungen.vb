''' <summary>
''' Joins an FST_Sondertage record to an FST_Betriebe and an FST_Abteilungen through three Guids,
''' each paired with an Overridable reference property.
''' </summary>
Public Class FST_SondertageZuordnungen

    Public Property SondertagUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Sondertage As FST_Sondertage

End Class
