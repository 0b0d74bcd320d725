''' <summary>
''' Bundles day competence templates into a named, sorted, coloured set. The collection starts as an
''' empty HashSet, so it is never Nothing after construction.
''' </summary>
Public Class TageskompetenzenVorlagensets

    Public Property SetUID As Guid

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Int32

    Public Property Farbe As Int32

    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen) = New HashSet(Of Tageskompetenzvorlagen)

End Class
