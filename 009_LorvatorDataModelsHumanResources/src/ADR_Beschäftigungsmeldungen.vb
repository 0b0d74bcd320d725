' Entity class for one Meldegrund entry of an employment, with optional Beginn and Ende dates and
' a Storno flag, linked to ADR_Beschäftigungen.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Beschäftigungsmeldungen

    <Key>
    <Required>
    Public Property MeldungUID As Guid

    Public Property BeschäftigungUID As Guid
    Public Property Meldegrund As Integer
    ''' <summary>
    ''' Both dates are nullable, so either can be left empty.
    ''' </summary>
    Public Property Beginn As Date?
    Public Property Ende As Date?
    Public Property Storno As Boolean

    'Navigation
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
