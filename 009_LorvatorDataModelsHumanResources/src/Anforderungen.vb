''' <summary>
''' Entity row for a requirement with optional category, group and validity dates; a null GültigVon
''' or GültigBis leaves that end of the range open. The Stellenanforderungen collection starts as an
''' empty HashSet.
''' </summary>
Public Class Anforderungen
    Public Property AnforderungUID As System.Guid
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property GültigVon As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Stellenanforderungen As ICollection(Of Stellenanforderungen) = New HashSet(Of Stellenanforderungen)

End Class
