' Data-only link record holding four Guid keys and single references to FST_Abteilungen,
' FST_Betriebe and FST_Infotypen; it has no collections.
Imports System

Public Class FST_InfotypenZuordnungen
    Public Property InfotypUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property InfotypenZuordnungUID As System.Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Infotypen As FST_Infotypen

End Class
