''' <summary>
''' Records an advance for a Beschäftigung on a Datum, with an AuszahlerUID key and an amount stored
''' as a nullable Single. Two Overridable properties expose ADR_Beschäftigungen objects.
''' </summary>
Public Class ADR_Vorschüsse
    Public Property VorschussUID As Guid

    Public Property BeschäftigungUID As Guid

    Public Property AuszahlerUID As Guid

    Public Property Datum As Date

    Public Property Vorschuss As Nullable(Of Single)

    Public Property ErstelltAm As Date

    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
End Class
