''' <summary>
''' Record under a BeschäftigungUID with an integer SortId, a nullable Start and Ende date pair, a
''' nullable Single Vergütung and an Overridable ADR_Beschäftigungen reference.
''' </summary>
Public Class ADR_Lehrjahre

    Public Property LehrjahrUID As System.Guid

    Public Property BeschäftigungUID As System.Guid

    Public Property SortId As Integer

    Public Property Bezeichnung As String

    Public Property Start As Date?

    Public Property Ende As Date?

    Public Property Vergütung As Single?

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
