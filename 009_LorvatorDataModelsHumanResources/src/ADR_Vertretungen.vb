''' <summary>
''' Holds a substitution record linking two Beschäftigung keys over a validity range starting at
''' GültigAb, whose end GültigBis may be Nothing, with two Overridable ADR_Beschäftigungen
''' references.
''' </summary>
Public Class ADR_Vertretungen
    Public Property VertretungUID As Guid

    Public Property VertreneBeschäftigungUID As Guid

    Public Property VertredendeBeschäftigungUID As Guid

    Public Property GültigAb As Date

    Public Property GültigBis As Nullable(Of Date)

    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
End Class
