''' <summary>
''' Parent record for FST_Sondertage, with the same label and sort fields as the groups plus a Byte
''' array Icon and an optional BundeslandId and RegionUID, each mirrored by a reference to
''' Bundesländer or FST_Regionen. The constructor starts the child collection as an empty HashSet.
''' </summary>
Public Class FST_SondertageKategorien

    Sub New()
        Me.FST_Sondertage = New HashSet(Of FST_Sondertage)
    End Sub

    Public Property SondertageKategorieUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Icon As Byte()
    Public Property BundeslandId As Nullable(Of Integer)
    Public Property RegionUID As Nullable(Of Guid)
    Public Property Storno As Boolean


    Public Overridable Property Bundesländer As Bundesländer
    Public Overridable Property FST_Regionen As FST_Regionen
    Public Overridable Property FST_Sondertage As ICollection(Of FST_Sondertage)

End Class
