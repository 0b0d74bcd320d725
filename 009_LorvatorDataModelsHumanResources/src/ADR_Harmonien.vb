''' <summary>
''' Record with two Integer scores, Harmoniewert and Arbeitswert, nullable GültigAb, GültigBis and
''' ErfasstAm dates, and three Guids. Its three Overridable navigation properties all share the type
''' ADR_Beschäftigungen, and their numbered names give no pairing with BeschäftigungUID, KollegeUID
''' or ErfasserUID.
''' </summary>
Public Class ADR_Harmonien

    Public Property HarmonieUID As System.Guid

    Public Property BeschäftigungUID As System.Guid

    Public Property KollegeUID As System.Guid

    Public Property ErfasserUID As System.Guid

    Public Property Harmoniewert As Integer

    Public Property Arbeitswert As Integer

    Public Property Titel As String

    Public Property Kürzel As String

    Public Property GültigAb As Date?

    Public Property GültigBis As Date?

    Public Property ErfasstAm As Date?

    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen

End Class
