''' <summary>
''' Named, sorted, coloured group owning FST_Zeiträume; the constructor starts that set empty so
''' additions need no Nothing check.
''' </summary>
Public Class FST_ZeitraumGruppen
    Public Sub New()
        Me.FST_Zeiträume = New HashSet(Of FST_Zeiträume)()
    End Sub

    Public Property ZeitraumGruppeUID As Guid
    Public Property Bezeichnung As String
    Public Property SortId As Int32
    Public Property Farbe As Int32
    Public Property Storno As Boolean
    Public Overridable Property FST_Zeiträume As ICollection(Of FST_Zeiträume)
End Class
