''' <summary>
''' Entity row recording an adjustment with hours, days and amount for one BeschäftigungUID on a
''' date. AbrechnungsmodellUID is nullable, so the FST_Abrechnungsmodelle link is optional while the
''' employment link is always required.
''' </summary>
Public Class ADR_ZeitkontoAusgleiche
    Public Property BeschäftigungUID As System.Guid
    Public Property Datum As Date
    Public Property Typ As Integer
    Public Property Stunden As Double
    Public Property Notiz As String
    Public Property Betrag As Double
    Public Property Tage As Double
    Public Property AusgleichUID As System.Guid
    Public Property AbrechnungsmodellUID As Nullable(Of System.Guid)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
End Class
