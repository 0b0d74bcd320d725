' Holds one event record as an Entity Framework entity: scalar columns keyed by Guids, plus
' Overridable navigation properties that the framework can replace with proxies to lazy-load the
' related organisation, employment, team and type rows. Keys declared as Guid? mark optional
' links, and Erinnerung is an optional date.
Imports System.Data.Entity

Public Class Ereignisse
    Public Property EreignisUID As Guid
    Public Property ErstellerUID As Guid
    Public Property FirmaUID As Guid?
    Public Property BetriebUID As Guid?
    Public Property AbteilungUID As Guid?
    Public Property BeschäftigungUID As Guid?
    Public Property EmpfängerTeamUID As Guid?
    Public Property EmpfängerBeschäftigungUID As Guid?
    Public Property TypUID As Guid?
    Public Property Bezeichnung As String
    Public Property Datum As Date
    Public Property Notiz As String
    Public Property Aktion As String
    Public Property Sichtbarkeitslevel As Int32
    Public Property Privat As Int32
    Public Property Erinnerung As Date?
    Public Property Status As Int32
    Public Property NotifyLevel As Int32
    ''' <summary>
    ''' The three navigations share the type ADR_Beschäftigungen, so only their suffixes distinguish
    ''' them, not their type.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Teams As FST_Teams
    Public Overridable Property Typen As Typen
End Class
