' Record pairing an ADR_Beschäftigungen with an ErstelltAm and a VerfälltAm date, optionally
' linked to an FST_Benutzer through the nullable UserUID.
Imports HumanResourcesEnums
Public Class Tokens
    Public Property TokenUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property ErstelltAm As Date
    Public Property VerfälltAm As Date
    Public Property UserUID As Guid?

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property FST_Benutzer As FST_Benutzer

End Class
