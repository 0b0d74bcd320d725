''' <summary>
''' Joins an FST_Schichten record to an FST_Betriebe and an FST_Abteilungen through three Guids,
''' each paired with an Overridable reference property.
''' </summary>
Public Class FST_SchichtenZuordnungen

    Public Property SchichtUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Schichten As FST_Schichten

End Class
