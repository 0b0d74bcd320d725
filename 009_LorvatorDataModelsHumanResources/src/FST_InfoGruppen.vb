' Data-only record with a Guid key, text, a sort value and an InfoItems collection that starts
' empty.
Imports System
Imports System.Collections.Generic

Public Class FST_InfoGruppen
    Public Property InfoGruppeUID As System.Guid
    Public Property Bezeichnung As String
    Public Property SortId As Integer

    Public Overridable Property InfoItems As ICollection(Of InfoItems) = New HashSet(Of InfoItems)

End Class
