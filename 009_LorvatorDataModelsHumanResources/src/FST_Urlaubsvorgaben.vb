''' <summary>
''' Plain data holder with no logic: a rule record keyed by VorgabeUID, scoped by firm, Betrieb and
''' department keys, with integer-coded comparison fields whose codes are not defined here.
''' </summary>
Public Class FST_Urlaubsvorgaben

    Public Property VorgabeUID As Guid

    Public Property FirmaUID As Guid
    Public Property BetriebUID As Guid

    Public Property AbteilungUID As Guid
    Public Property Bezeichnung As String

    Public Property Typ As Int32

    Public Property Vergleichsatum As Int32
    Public Property [Operator] As Int32
    Public Property Vergleichswert As Int32
    Public Property Ziel As Int32
    Public Property Zieltage As Int32

    ''' <summary>
    ''' Both bounds are nullable, so either end may stay open.
    ''' </summary>
    Public Property GültigAb As Date?
    Public Property GültigBis As Date?

    Public Property Priorität As Int32

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen


End Class
