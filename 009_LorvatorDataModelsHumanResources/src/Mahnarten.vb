' Defines a reminder type with a title and texts, and holds the reminders that use it.
Imports System
Imports System.Collections.Generic

Public Class Mahnarten
    Public Sub New()
        ' Mahnungen starts empty rather than Nothing after construction.
        Me.Mahnungen = New HashSet(Of Mahnungen)
    End Sub

    Public Property MahnartUID As System.Guid
    Public Property Id As Integer
    Public Property Titel As String
    Public Property Text2 As String
    Public Property Text As String
    Public Property FussText As String

    Public Overridable Property Mahnungen As ICollection(Of Mahnungen)

End Class
