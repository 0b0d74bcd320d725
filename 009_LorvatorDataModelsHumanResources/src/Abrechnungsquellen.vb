''' <summary>
''' Record tying one source, identified by QuellUID and an integer QuellenTyp, to an Abrechnungen
''' entry with its value.
''' </summary>
Public Class Abrechnungsquellen
    Public Property ZuweisungUID As System.Guid
    Public Property AbrechnungUID As System.Guid
    Public Property QuellenTyp As Integer
    Public Property QuellUID As System.Guid
    Public Property Wert As Decimal

    Public Overridable Property Abrechnungen As Abrechnungen

End Class
