''' <summary>
''' Records a dated customer action with an optional category and group, and its participation
''' collection starts empty rather than Nothing.
''' </summary>
Public Class Kundenaktionen
    Public Property AktionUID As Guid
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property Bezeichnung As String
    Public Property Datum As DateTime

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property KundenTeilnahmen As ICollection(Of KundenTeilnahmen) = New HashSet(Of KundenTeilnahmen)

End Class
