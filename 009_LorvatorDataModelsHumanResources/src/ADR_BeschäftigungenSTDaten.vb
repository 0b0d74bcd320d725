' Entity class holding a dated set of tax figures for one employment. It has its own Guid key, the
' employment's id, a GültigAb date and yearly, monthly, weekly and daily amounts. A collection
' navigation points to ADR_Beschäftigungen.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_BeschäftigungenSTDaten

    ''' <summary>
    ''' The constructor starts the navigation as an empty HashSet, so code can add to it on a new
    ''' instance without a null check.
    ''' </summary>
    Public Sub New()
        ADR_Beschäftigungen = New HashSet(Of ADR_Beschäftigungen)
    End Sub

    <Key>
    <Required>
    Public Property STUID As Guid
    Public Property BeschäftigungUID As Guid

    <Required>
    Public Property GültigAb As DateTime

    Public Property SteuerID As String
    Public Property FANummer As String
    Public Property ZuständigesFinanzamt As String

    ''' <summary>
    ''' Integer? can hold Nothing, but Required makes data-annotation validation reject that, so a
    ''' missing Steuerklasse fails validation.
    ''' </summary>
    <Required>
    Public Property Steuerklasse As Integer?

    ''' <summary>
    ''' On non-nullable Integer and Double properties Required cannot fail, because 0 is still a
    ''' value, so a zero here passes validation.
    ''' </summary>
    <Required>
    Public Property Konfession As Integer

    <Required>
    Public Property KonfessionEhegatte As Integer

    <Required>
    Public Property Kinderfreibetrag As Double

    <Required>
    Public Property FreibetragJahr As Double

    <Required>
    Public Property FreibetragMonat As Double

    <Required>
    Public Property FreibetragWoche As Double

    <Required>
    Public Property FreibetragTag As Double

    <Required>
    Public Property HinzurechnungsbetragJahr As Double

    <Required>
    Public Property HinzurechnungsbetragMonat As Double

    <Required>
    Public Property HinzurechnungsbetragWoche As Double

    <Required>
    Public Property HinzurechnungsbetragTag As Double

    'Navigation
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen)

End Class
