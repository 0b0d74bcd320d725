''' <summary>
''' Category counterpart of the group record, same fields; its FST_Zeiträume set is created empty by
''' the constructor, never Nothing.
''' </summary>
Public Class FST_ZeitraumKategorien
    Public Sub New()
        Me.FST_Zeiträume = New HashSet(Of FST_Zeiträume)()
    End Sub

    Public Property ZeitraumKategorieUID As Guid
    Public Property Bezeichnung As String
    Public Property SortId As Int32
    Public Property Farbe As Int32
    Public Property Storno As Boolean
    Public Overridable Property FST_Zeiträume As ICollection(Of FST_Zeiträume)
End Class
