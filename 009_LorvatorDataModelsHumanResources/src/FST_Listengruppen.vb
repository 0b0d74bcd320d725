' Holds one Listengruppe record with its scalar columns and an FST_Tätigkeiten collection that
' starts as an empty HashSet, so it can be filled without a Nothing check.
Imports Lorvator.Enums

Public Class FST_Listengruppen


    Public Property ListengruppeUID As Guid
    Public Property ListengruppeQuelle As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Ebene As Integer
    Public Property SortId As Integer
    Public Property Storno As Boolean
    Public Property UniqueKey As Guid


    Public Overridable Property FST_Tätigkeiten As ICollection(Of FST_Tätigkeiten) = New HashSet(Of FST_Tätigkeiten)

End Class
