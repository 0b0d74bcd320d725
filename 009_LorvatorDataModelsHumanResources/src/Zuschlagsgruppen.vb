''' <summary>
''' Surcharge group linked to many billing models, with Integer selection settings.
''' </summary>
Public Class Zuschlagsgruppen
    ''' <summary>
    ''' Starts the model collection empty rather than null.
    ''' </summary>
    Public Sub New()
        FST_Abrechnungsmodelle = New HashSet(Of FST_Abrechnungsmodelle)
    End Sub

    Public Property GruppeUID As Guid
    Public Property Bezeichnung As String
    Public Property Selektion As Integer
    Public Property VerwendbareModelle As Integer

    Public Overridable Property FST_Abrechnungsmodelle As ICollection(Of FST_Abrechnungsmodelle)
End Class
