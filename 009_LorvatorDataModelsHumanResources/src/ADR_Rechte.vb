' Stores a right with an integer Typ and string Wert, attached to an employment or an employee
' role; both links are nullable.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class ADR_Rechte
    Public Property RechtUID As System.Guid
    Public Property BeschäftigungUID As Nullable(Of System.Guid)
    Public Property MitarbeiterrolleUID As Nullable(Of System.Guid)
    Public Property Typ As Integer
    Public Property Wert As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Mitarbeiterrollen As FST_Mitarbeiterrollen
End Class
