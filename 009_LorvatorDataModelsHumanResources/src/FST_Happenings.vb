' Data-only record keyed by both a Guid and an integer id, with four related collections and no
' behaviour of its own.
Imports System
Imports System.Collections.Generic

Public Class FST_Happenings
    Public Property HappeningUID As System.Guid
    Public Property HappeningId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Storno As Boolean

    ''' <summary>
    ''' Every collection starts as an empty HashSet, so code can add to a new instance without first
    ''' checking for Nothing.
    ''' </summary>
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten) = New HashSet(Of ADR_Zeiten)
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe) = New HashSet(Of Standardbedarfe)
    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe) = New HashSet(Of FST_Betriebe)
    Public Overridable Property Pläne As ICollection(Of Pläne) = New HashSet(Of Pläne)

End Class
