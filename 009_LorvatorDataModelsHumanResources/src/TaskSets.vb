' Task set with display fields and three child collections: visibility links, task assignments and
' directly linked tasks.
Imports System.ComponentModel.DataAnnotations
Public Class TaskSets

    Public Property SetUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer

    ''' <summary>
    ''' Each collection starts as an empty HashSet, so a new instance can be iterated without a
    ''' Nothing check. Duplicates are judged by reference.
    ''' </summary>
    Public Overridable Property TaskSetSichtbarkeiten As ICollection(Of TaskSetSichtbarkeiten) = New HashSet(Of TaskSetSichtbarkeiten)
    Public Overridable Property TaskSetTasks As ICollection(Of TaskSetTasks) = New HashSet(Of TaskSetTasks)
    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)

End Class
