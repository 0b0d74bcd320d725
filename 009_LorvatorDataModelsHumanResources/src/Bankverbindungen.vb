''' <summary>
''' Holds IBAN, BIC, bank name, labels, LinkUID with LinkTyp, and a validity window from GültigAb to
''' an optional GültigBis. Ansprechpartner is optional through a nullable key, and Verträge starts
''' as an empty HashSet.
''' </summary>
Public Class Bankverbindungen
    Public Property BankverbindungUID As System.Guid
    Public Property AnsprechpartnerUID As Nullable(Of System.Guid)
    Public Property LinkUID As System.Guid
    Public Property LinkTyp As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property IBAN As String
    Public Property BIC As String
    Public Property Bank As String
    Public Property GültigAb As Date
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property Ansprechpartner As Ansprechpartner
    Public Overridable Property Verträge As ICollection(Of Verträge) = New HashSet(Of Verträge)

End Class
