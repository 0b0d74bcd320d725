' Holds per-date target figures for an employment: target and FehlVorgabe values in both hours and
' days, plus Quelle, Schnittzeitraum and averaging values.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class ADR_Sollzeiten
    Public Property BeschäftigungUID As System.Guid
    Public Property Datum As System.DateTime
    Public Property SollStunden As Double
    Public Property SollTage As Double
    Public Property FehlVorgabeStunden As Double
    Public Property FehlVorgabeTage As Double
    Public Property Quelle As Integer
    Public Property Schnittzeitraum As Integer
    ''' <summary>
    ''' PlanAnrechnung and Durchschnitt are Single, unlike the Double figures above them.
    ''' </summary>
    Public Property PlanAnrechnung As Single
    Public Property Durchschnitt As Single

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
End Class
