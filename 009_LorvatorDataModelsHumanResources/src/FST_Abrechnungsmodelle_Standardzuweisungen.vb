' Default assignment of a model to a combination of Firma, Betrieb, Abteilung and
' Mitarbeitergruppe, each given both as a Guid key and as an object reference.
Option Strict On
Option Explicit On

Public Class FST_Abrechnungsmodelle_Standardzuweisungen
    Public Property ZuweisungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property MitarbeitergruppeUID As System.Guid
    ''' <summary>
    ''' Mitarbeiterkategorie, GültigVon and GültigBis are nullable, so any of them can be left
    ''' unset, while every Guid key here is non-nullable and always holds a value.
    ''' </summary>
    Public Property Mitarbeiterkategorie As System.Nullable(Of Integer)
    Public Property GültigVon As System.Nullable(Of Date)
    Public Property GültigBis As System.Nullable(Of Date)
    Public Property FirmaUID As System.Guid
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Mitarbeitergruppen As FST_Mitarbeitergruppen
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
    Public Overridable Property FST_Firmen As FST_Firmen

End Class
