''' <summary>
''' Holds one LohnbestandteilStapel record with a Guid key, integer settings, an optional validity
''' range and its LohnbestandteilStapelBestandteile collection, which starts as an empty HashSet so
''' new instances can be added to directly.
''' </summary>
Public Class LohnbestandteilStapel
    Public Property StapelUID As Guid
    Public Property AnlageStandard As Integer
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Overridable Property LohnbestandteilStapelBestandteile As ICollection(Of LohnbestandteilStapelBestandteile) = New HashSet(Of LohnbestandteilStapelBestandteile)

End Class
