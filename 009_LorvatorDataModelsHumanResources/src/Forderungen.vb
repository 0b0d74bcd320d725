' Holds a Guid-keyed record with a Single value and a Buchungen collection, which the constructor
' starts as an empty set.
Imports System

Public Class Forderungen

    Public Sub New()
        Me.Buchungen = New HashSet(Of Buchungen)

    End Sub

    Public Property ForderungUID As Guid
    Public Property LinkUID As Guid
    Public Property LinkTyp As Integer
    Public Property Betrag As Single

    Public Overridable Property Buchungen As ICollection(Of Buchungen)

End Class
