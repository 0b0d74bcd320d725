' Holds one group record with its names, color, sort order, group type and deletion flag, plus the
' GUIDs of the categories the group refers to.
Imports HumanResourcesEnums

Namespace Common
Public Class Group
    Public Sub New()
        MyBase.New()
        ' Categories starts as an empty list, so new instances can be filled without a null check.
        Me._Categories = New List(Of Guid)
    End Sub

    Public Property Categories As IList(Of Guid)
    Public Property Color As Integer
    Public Property GroupUID As Guid
    Public Property IsDeleted As Boolean
    Public Property Name As String
    Public Property Note As String
    Public Property OnlyForDefinedCategories As Boolean
    Public Property ShortName As String
    Public Property SortId As Integer
    Public Property Type As GruppeTypen
End Class
End Namespace
