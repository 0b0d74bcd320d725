' Link entity tying one FST_Teams row to one FST_Firmen, one FST_Betriebe and one FST_Abteilungen
' row, each through a Guid key and a navigation property.
Imports Lorvator
Imports Lorvator.Conversions

Public Class FST_TeamsZuordnungen

    Public Property TeamUID As Guid
    Public Property FirmaUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    ''' <summary>
    ''' Unlike the other four Guids, ZuordnungUID has no matching navigation property.
    ''' </summary>
    Public Property ZuordnungUID As Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Teams As FST_Teams
End Class
