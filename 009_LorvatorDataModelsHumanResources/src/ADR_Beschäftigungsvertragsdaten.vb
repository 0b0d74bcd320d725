' Entity class for an employment's contract and payment details: hours, pay rates, bank data and
' monthly costs. Its key is BeschäftigungUID itself, so each employment has at most one such row,
' reached through the single ADR_Beschäftigungen navigation.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Beschäftigungsvertragsdaten

    <Key>
    <Required>
    Public Property BeschäftigungUID As Guid

    ''' <summary>
    ''' Nullable Guid, so an employment may have no Entlohnungsmodell assigned.
    ''' </summary>
    Public Property EntlohnungsmodellUID As Guid?
    Public Property Wochenstunden As Double
    Public Property Wochentage As Integer
    Public Property Monatsstunden As Double
    Public Property AnzahlInklusivüberstunden As Double
    Public Property Gehalt As Double

    Public Property StandardStundenlohn As Double
    Public Property StandardStundenkosten As Double
    Public Property StandardStundenpunkte As Double

    Public Property SNFBasis As Double
    Public Property Abschlagsstundenlohn As Double

    ''' <summary>
    ''' Zahlweg is stored as a plain Integer, and nothing in this class gives its values a meaning.
    ''' </summary>
    Public Property Zahlweg As Integer
    Public Property BLZ As String
    Public Property BIC As String
    Public Property Bankname As String
    Public Property Konto As String
    Public Property IBAN As String

    ''' <summary>
    ''' These amounts use Single while the figures above use Double, so they keep fewer significant
    ''' digits.
    ''' </summary>
    Public Property Monatsgehalt As Single
    Public Property Sonderzahlung1 As Single
    Public Property Sonderzahlung2 As Single
    Public Property Sonderzahlung3 As Single
    Public Property ArbeitsgeberNebenkosten As Single
    Public Property MonatskostenAbrechnung As Single
    Public Property MonatskostenVerwaltung As Single
    Public Property MonatskostenSachbezug As Single
    Public Property MonatskostenSonstige As Single

    'Navigation
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
