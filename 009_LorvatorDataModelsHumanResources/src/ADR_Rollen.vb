' Links an employment to a role through rows keyed by ZuweisungUID, optionally limited by
' GültigVon and GültigBis.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class ADR_Rollen
    Public Property ZuweisungUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property RolleUID As System.Guid
    ''' <summary>
    ''' Nothing on either date leaves that side unset.
    ''' </summary>
    Public Property GültigVon As Nullable(Of System.DateTime)
    Public Property GültigBis As Nullable(Of System.DateTime)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Mitarbeiterrollen As FST_Mitarbeiterrollen
End Class
