' Plain data class for an employment's pay data from a start date: wages, working days, monthly
' and weekly hours with their limits, and creation and change stamps.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Lohndaten

    Public Property LohndatenUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property GültigAb As Date
    ''' <summary>
    ''' These amounts are Single, which is binary floating point with about seven significant
    ''' digits, unlike the Decimal amounts in ADR_Lohnbestandteile.
    ''' </summary>
    Public Property Stundenlohn As Single
    Public Property Grundlohn As Single
    Public Property Stundenkosten As Single
    Public Property MindestlohnTarif As Single
    Public Property Garantielohn As Single
    Public Property Garantiezeitraum As Integer
    Public Property Wochentage As Single
    Public Property Monatsstunden As Single
    Public Property MonatsstundenGrenze As Single
    Public Property Wochenstunden As Single
    Public Property WochenstundenGrenze As Single
    Public Property ErstelltAm As Nullable(Of Date)
    Public Property GeändertAm As Nullable(Of Date)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
