''' <summary>
''' Lesevermerke zu Nachrichten: one row each time an employment, or a terminal, has shown a
''' notice.
''' </summary>
Public Class NachrichtenLesevermerke

    Public Property LesevermerkUID As System.Guid
    Public Property NachrichtUID As System.Guid
    Public Property BeschäftigungUID As Nullable(Of Guid)
    Public Property TerminalUID As Nullable(Of Guid)
    Public Property GelesenAm As System.DateTime

    Public Overridable Property Nachrichten As Nachrichten
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Terminals As FST_Terminals

End Class
