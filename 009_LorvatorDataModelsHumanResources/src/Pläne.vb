' Holds one plan record as a plain data class: scalar values keyed by PlanUID, Guid references to
' related records, and properties that expose those related records as objects or collections. The
' constructor fills each collection property with an empty HashSet, so code that adds to them on a
' new instance needs no null check. Single-object references such as ADR_Beschäftigungen start as
' Nothing until assigned. No member holds logic; values are only stored and read.
Imports System.ComponentModel.DataAnnotations

Public Class Pläne

    ''' <summary>
    ''' A HashSet ignores a second Add of an element it already holds, which for these element types
    ''' means the same object reference unless they override Equals.
    ''' </summary>
    Public Sub New()
        Me.PostPläne = New HashSet(Of PostPläne)
        Me.ADR_Zeiten = New HashSet(Of ADR_Zeiten)
        Me.TauschHistorie = New HashSet(Of TauschHistorie)
        Me.Einsatzübernahmen = New HashSet(Of Einsatzübernahmen)
    End Sub

    Public Property PlanUID As Guid
    ''' <summary>
    ''' Nothing here means no parent is set, which stays distinct from a Guid.Empty value.
    ''' </summary>
    Public Property ParentUID As Guid?
    Public Property Buchungsdatum As DateTime
    Public Property ArbeitsplatzUID As Guid
    Public Property HappeningUID As Guid
    Public Property TätigkeitUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property TagesabschnittUID As Guid
    Public Property SchichtUID As Guid
    Public Property ZeittypUID As Guid
    Public Property KostenmodellUID As Guid
    Public Property Einsatztyp As Integer
    ''' <summary>
    ''' Both ends may be Nothing independently, and this class does not check that Bis falls after
    ''' Von.
    ''' </summary>
    Public Property Von As DateTime?
    Public Property Bis As DateTime?
    ''' <summary>
    ''' Nothing is kept apart from 0, so a missing amount and a zero amount stay distinguishable.
    ''' </summary>
    Public Property Stunden As Double?
    Public Property Pause As Double?
    Public Property Grundlohn As Double?
    Public Property Kosten As Double?
    Public Property Zeitkontofaktor As Double?
    Public Property Notiz As String
    Public Property Quelle As Integer
    Public Property QuellUID As Guid?
    Public Property Erstellt As DateTime
    Public Property ErstelltVonUID As Guid
    Public Property Planstatus As Integer
    Public Property Mitarbeiterstatus As Integer
    Public Property Geändert As DateTime
    Public Property GeändertVonUID As Guid
    Public Property Veröffentlicht As DateTime?
    Public Property VeröffentlichtVonUID As Guid?
    Public Property Tauschstatus As Integer
    Public Property FreierEinsatzStatus As Integer
    Public Property SNFBetrag As Double
    Public Property Einsatzpauschale As Double
    Public Property Tagespauschale As Double
    Public Property VeranstaltungUID As Guid?
    Public Property TOPUID As Guid?
    Public Property ProjektUID As Guid?
    Public Property SubprojektUID As Guid?
    Public Property TaskUID As Guid?
    Public Property Mitarbeiterstatusnotiz As String
    Public Property Pause1Von As DateTime?
    Public Property Pause1Bis As DateTime?
    Public Property Pause2Von As DateTime?
    Public Property Pause2Bis As DateTime?
    Public Property MitarbeiterInfoStatus As Integer
    ''' <summary>
    ''' These numbered int, dbl and str slots carry no meaning inside this class; whatever reads or
    ''' writes them decides what each holds.
    ''' </summary>
    Public Property int1 As Integer?
    Public Property int2 As Integer?
    Public Property int3 As Integer?
    Public Property int4 As Integer?
    Public Property int5 As Integer?
    Public Property int6 As Integer?
    Public Property int7 As Integer?
    Public Property int8 As Integer?
    Public Property int9 As Integer?
    Public Property int10 As Integer?
    Public Property dbl1 As Double?
    Public Property dbl2 As Double?
    Public Property dbl3 As Double?
    Public Property dbl4 As Double?
    Public Property dbl5 As Double?
    Public Property dbl6 As Double?
    Public Property dbl7 As Double?
    Public Property dbl8 As Double?
    Public Property dbl9 As Double?
    Public Property dbl10 As Double?
    Public Property str1 As String
    Public Property str2 As String
    Public Property str3 As String
    Public Property str4 As String
    Public Property str5 As String
    ''' <summary>
    ''' These Decimal values are not nullable and start at 0, unlike the nullable Double amounts
    ''' above.
    ''' </summary>
    Public Property StundenNacht1 As Decimal
    Public Property StundenNacht2 As Decimal
    Public Property StundenSonntag As Decimal
    Public Property StundenFeiertag As Decimal
    Public Property StundenBesondererFeiertag As Decimal
    Public Property NSFGrundlohn As Decimal
    ''' <summary>
    ''' This Guid and the GLKonten object further down are separate properties, and nothing here
    ''' keeps them in step.
    ''' </summary>
    Public Property GLKontoUID As Guid?
    Public Property BisZeitAnzeigen As Integer

    ''' <summary>
    ''' Assigning Nothing to a collection property replaces the empty set from the constructor, so
    ''' later Add calls would then fail.
    ''' </summary>
    Public Overridable Property PostPläne As ICollection(Of PostPläne)
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten)
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Happenings As FST_Happenings
    Public Overridable Property FST_Schichten As FST_Schichten
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
    Public Overridable Property FST_Zeittypen As FST_Zeittypen
    Public Overridable Property TauschHistorie As ICollection(Of TauschHistorie)
    Public Overridable Property Einsatzübernahmen As ICollection(Of Einsatzübernahmen)
    Public Overridable Property GLKonten As GLKonten

End Class
