''' <summary>
''' Stores a Bezeichnung, SortId, Farbe and an optional GültigAb/GültigBis range, and starts its
''' FST_AnforderungsprofilKompetenzen collection as an empty HashSet, so a new instance never holds
''' Nothing there.
''' </summary>
Public Class FST_Anforderungsprofile
    Public Property AnforderungsprofilUID As System.Guid
    Public Property Bezeichnung As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property FST_AnforderungsprofilKompetenzen As ICollection(Of FST_AnforderungsprofilKompetenzen) = New HashSet(Of FST_AnforderungsprofilKompetenzen)
End Class
