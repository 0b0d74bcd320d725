' Holds one description record with title and text, which may be assigned to a group and a
' category by key. It also owns a collection of related AusschreibungsBeschreibungen records.
Imports System
Imports System.Collections.Generic

Partial Public Class Beschreibungen
    Public Sub New()
        ' Starts the collection empty rather than Nothing, so items can be added right after
        ' construction.
        Me.AusschreibungsBeschreibungen = New HashSet(Of AusschreibungsBeschreibungen)()
    End Sub

    Public Property BeschreibungUID As System.Guid
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    Public Property Titel As String
    Public Property Text As String

    Public Overridable Property AusschreibungsBeschreibungen As ICollection(Of AusschreibungsBeschreibungen)
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien

End Class
