' Entity for a named, coloured set linked to a customer by KundeUID and optionally to a group and
' category. The constructor creates empty Buchungen and Vorgänge collections so that adding to
' them needs no null check.
Partial Public Class VorgangsSets

    Public Sub New()
        Me.Buchungen = New HashSet(Of Buchungen)
        Me.Vorgänge = New HashSet(Of Vorgänge)
    End Sub

    Public Property SetUID As Guid
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Id As Integer
    Public Property Farbe As Integer
    Public Property KundeUID As Guid

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
    Public Overridable Property Vorgänge As ICollection(Of Vorgänge)
    Public Overridable Property Kunden As Kunden

End Class
