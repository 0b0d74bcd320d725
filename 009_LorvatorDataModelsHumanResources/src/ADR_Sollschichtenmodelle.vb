' Assigns a target shift model to an employment from GültigAb, optionally until GültigBis, and
' keeps Single start and end balances.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class ADR_Sollschichtenmodelle
    Public Property MitarbeitersollschichtenmodellUID As System.Guid
    Public Property SollschichtenmodellUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    ''' <summary>
    ''' GültigAb is not nullable, so every assignment has a start and only the end may be Nothing.
    ''' </summary>
    Public Property GültigAb As System.DateTime
    Public Property GültigBis As Nullable(Of System.DateTime)
    Public Property StartSaldo As Single
    Public Property EndSaldo As Single

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Sollschichtenmodelle As FST_Sollschichtenmodelle
End Class
