' Holds one record as plain settable properties: Guid keys, a required timestamp, an optional date
' with optional start and end times, free text and two integer codes.
Imports System

Public Class Einsatzübernahmen
    Public Property EinsatzübernahmeUID As System.Guid
    Public Property EinsatzUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property AbgabeZeitpunkt As System.DateTime
    Public Property Datum As Nullable(Of System.DateTime)
    ''' <summary>
    ''' Von and Bis are TimeSpan values, so each holds a time apart from Datum and may be Nothing.
    ''' </summary>
    Public Property Von As Nullable(Of System.TimeSpan)
    Public Property Bis As Nullable(Of System.TimeSpan)
    Public Property Notiz As String
    Public Property Kommentar As String
    Public Property ErstelltProgId As Integer
    Public Property Status As Integer

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Pläne As Pläne

End Class
