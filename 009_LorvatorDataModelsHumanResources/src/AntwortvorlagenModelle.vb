' Groups Antwortvorlagen under one Guid key with a name, short code, sort order and Storno flag.
Imports System
Imports System.Collections.Generic

Public Class AntwortvorlagenModelle
    Public Property ModellUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Storno As Boolean

    ''' <summary>
    ''' Starts empty rather than Nothing.
    ''' </summary>
    Public Overridable Property Antwortvorlagen As ICollection(Of Antwortvorlagen) = New HashSet(Of Antwortvorlagen)

End Class
