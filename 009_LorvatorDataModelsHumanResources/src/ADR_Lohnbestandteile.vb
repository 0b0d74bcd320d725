' Plain data class for one pay component of an employment: count, amount, factor, validity range
' and costs, with references to the employment and the component definition.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Lohnbestandteile

    Public Property LohnbestandteilUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property Anzahl As Integer
    ''' <summary>
    ''' Betrag and Faktor may both be null, and nothing here requires either of them to be set.
    ''' </summary>
    Public Property Betrag As Nullable(Of Decimal)
    Public Property Faktor As Nullable(Of Decimal)
    Public Property GültigVon As Date
    Public Property GültigBis As Nullable(Of Date)
    Public Property Kostenfaktor As Decimal
    Public Property Kosten As Decimal
    Public Property BestandteilUID As System.Guid

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Lohnbestandteile As Lohnbestandteile

End Class
