''' <summary>
''' Holds one availability entry for a Beschäftigung on a given Datum, with optional Von and Bis
''' times and an optional EventUID. Guid keys sit beside Overridable navigation properties, two of
''' them of type ADR_Beschäftigungen, so code must not assume both refer to the same record.
''' </summary>
Public Class ADR_Verfügbarkeiten
    Public Property VerfügbarkeitUID As Guid

    Public Property BeschäftigungUID As Guid

    Public Property WunschbuchtypUID As Guid

    Public Property ErstellerUID As Guid

    Public Property EventUID As Nullable(Of Guid)

    Public Property Datum As Date

    Public Property Von As Nullable(Of TimeSpan)

    Public Property Bis As Nullable(Of TimeSpan)

    Public Property AbgegebenAm As Date

    Public Property ErstelltAm As Date

    Public Property ErstelltProgrammId As Integer

    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen

    Public Overridable Property Events As Events

    Public Overridable Property FST_Wunschbuchtypen As FST_Wunschbuchtypen
End Class
