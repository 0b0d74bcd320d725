' Holds one split entry as a plain data record. Guid keys point at a booking, an account, a cost
' centre and an employment, and object references lead to those same four records.
Imports System

Public Class Splittbuchungen

    Public Sub New()

    End Sub

    Public Property SplittbuchungUID As Guid
    Public Property BuchungUID As Guid
    Public Property KontoUID As Guid
    Public Property KostenstelleUID As Guid
    Public Property BeschäftigungUID As Guid
    ''' <summary>
    ''' Zugang and Abgang are Single, which keeps about seven significant digits.
    ''' </summary>
    Public Property Zugang As Single
    Public Property Abgang As Single
    Public Property Typ As Integer
    Public Property AuswertungTyp As Integer
    Public Property Notiz As String
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property Konten As Konten
    Public Overridable Property Buchungen As Buchungen

End Class
