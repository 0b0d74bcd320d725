' Holds a single partner record as plain data: contact and address strings, an integer id, a
' Storno flag and a sort order, plus Overridable collections of related Konten and Buchungen.
Partial Public Class Partner
    Public Sub New()
        ' The constructor starts both collections empty, so code can add accounts or bookings to a
        ' new Partner without checking for Nothing.
        Me.Konten = New HashSet(Of Konten)
        Me.Buchungen = New HashSet(Of Buchungen)
    End Sub

    Public Property PartnerUID As System.Guid
    Public Property Name As String
    Public Property Bezeichnung As String
    Public Property Firma As String
    Public Property Straße As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Kontaktname As String
    Public Property Telefon As String
    Public Property Telefon2 As String
    Public Property Fax As String
    Public Property Email As String
    Public Property Storno As Boolean
    Public Property PartnerId As Integer
    Public Property SortId As Integer

    Public Overridable Property Konten As ICollection(Of Konten)
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
End Class
