' Data-only record keyed by a Guid and an integer id, holding text, sort and integer values and
' three Boolean flags, with empty-initialised collections of FST_InfotypenZuordnungen and
' Sollbedarfe.
Imports System
Imports System.Collections.Generic

Public Class FST_Infotypen
    Public Property InfotypUID As System.Guid
    Public Property InfotypId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    Public Property Drucken As Boolean
    Public Property InAushangAnzeigen As Boolean

    Public Overridable Property FST_InfotypenZuordnungen As ICollection(Of FST_InfotypenZuordnungen) = New HashSet(Of FST_InfotypenZuordnungen)
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe) = New HashSet(Of Sollbedarfe)

End Class
