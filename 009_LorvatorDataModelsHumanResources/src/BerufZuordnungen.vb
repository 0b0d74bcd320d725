''' <summary>
''' Links one Berufe row to an FST_Firmen, FST_Betriebe and FST_Abteilungen row through four
''' non-nullable Guid keys. Each key is paired with an Overridable navigation property.
''' </summary>
Public Class BerufZuordnungen
    Public Property ZuordnungUID As System.Guid
    Public Property BerufUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid

    Public Overridable Property Berufe As Berufe
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen

End Class
