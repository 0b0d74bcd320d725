' Plain data class for an employment's figures in one year and month, with a reference to the
' employment; every amount except VorschussVerrechnung is nullable.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Monatsdaten

    Public Property MonatsdatenUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    ''' <summary>
    ''' Jahr and Monat are plain integers, and no range such as 1 to 12 is enforced here.
    ''' </summary>
    Public Property Jahr As Integer
    Public Property Monat As Integer
    Public Property Stunden As Nullable(Of Single)
    Public Property Tage As Nullable(Of Single)
    Public Property Gehalt As Nullable(Of Single)
    Public Property ArbeitgeberGesamtkosten As Nullable(Of Single)
    Public Property Vorschuss As Nullable(Of Single)
    Public Property VorschussVerrechnung As Integer
    Public Property Mahlzeiten As Nullable(Of Single)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
