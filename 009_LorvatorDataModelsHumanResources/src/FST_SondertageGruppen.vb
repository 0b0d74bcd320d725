''' <summary>
''' Parent record for FST_Sondertage, with a Guid, Bezeichnung, Kürzel, SortId, Integer Farbe and
''' Storno flag; the constructor starts the child collection as an empty HashSet.
''' </summary>
Public Class FST_SondertageGruppen

    Sub New()
        Me.FST_Sondertage = New HashSet(Of FST_Sondertage)
    End Sub

    Public Property SondertageGruppeUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean

    Public Overridable Property FST_Sondertage As ICollection(Of FST_Sondertage)

End Class
