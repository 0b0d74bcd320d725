' Records a presence that links an employment to a status value from Von onward, with each GUID
' key matched by a navigation property.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class ADR_Präsenzen
    Public Property PräsenzUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property StatusUID As System.Guid
    Public Property Von As System.DateTime
    ''' <summary>
    ''' Nullable, so a presence can stay open-ended.
    ''' </summary>
    Public Property Bis As Nullable(Of System.DateTime)
    Public Property GeplantesEnde As Nullable(Of System.DateTime)
    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Statuswerte As Statuswerte

End Class
