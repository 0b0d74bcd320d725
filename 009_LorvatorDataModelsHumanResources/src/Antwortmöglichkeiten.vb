' Holds one answer record as plain properties: Guid keys, texts, sort and colour integers, Decimal
' scores and a Storno flag, plus references to a Fragen and a Neigungssektoren object and a
' collection of Durchführungsantworten.
Imports System
Imports System.Collections.Generic

Public Class Antwortmöglichkeiten
    Public Property AntwortUID As System.Guid
    Public Property FrageUID As System.Guid
    Public Property AntwortTyp As Integer
    Public Property AntwortText As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Buchstabe As String
    Public Property Bemerkung As String
    ''' <summary>
    ''' Nullable, so a record may carry no Guid here at all.
    ''' </summary>
    Public Property NeigungssektorUID As Nullable(Of System.Guid)
    Public Property SektorWert As Decimal
    Public Property Punkte As Decimal
    Public Property Storno As Boolean
    Public Property AntwortZahl As Integer
    Public Property NächsteFrageId As Integer
    Public Property Titel As String
    Public Property LeiterAntwortText As String
    Public Property LeiterBemerkung As String

    Public Overridable Property Fragen As Fragen
    Public Overridable Property Neigungssektoren As Neigungssektoren
    ''' <summary>
    ''' Starts as an empty HashSet, so a new instance accepts added items at once.
    ''' </summary>
    Public Overridable Property Durchführungsantworten As ICollection(Of Durchführungsantworten) = New HashSet(Of Durchführungsantworten)

End Class
