' Data class for one calculation row of a model, holding Guid keys, integer-coded Operator and
' Werttyp, a Decimal value, and a SortId position.
Option Strict On
Option Explicit On

Public Class FST_Abrechnungsmodelle_Abschlussberechnungen
    Public Property BerechnungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property [Operator] As Integer
    Public Property Werttyp As Integer
    Public Property Wert As Decimal
    Public Property SortId As Integer
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle

End Class
