''' <summary>
''' Holds a wish entry for a Beschäftigung on a Datum, typed by a Wunschbuchtyp key and optionally
''' tied to an event. Unlike its sibling classes, it has no UID property of its own.
''' </summary>
Public Class ADR_Wünsche
    Public Property BeschäftigungUID As Guid

    Public Property Datum As Date

    Public Property WunschbuchtypUID As Guid

    Public Property Bemerkung As String

    Public Property EventUID As Nullable(Of Guid)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property FST_Wunschbuchtypen As FST_Wunschbuchtypen

    Public Overridable Property Events As Events
End Class
