' Holds one selectable option of a poll, with a label, a colour, a sort position and the votes
' cast for it.
Option Strict On
Option Explicit On


Public Class TerminabstimmungOptionen

    Public Property OptionUID As Guid 'OptionUID
    Public Property AbstimmungUID As Guid 'AbstimmungUID
    Public Property Bezeichnung As String 'Bezeichnung
    Public Property Farbe As Integer 'Farbe
    Public Property SortId As Integer 'SortId
    Public Property Info As String 'Info

    ''' <summary>
    ''' Starts as an empty HashSet, so a new option can take votes without a null check. Entries
    ''' compare by reference because TerminabstimmungStimmen does not override Equals.
    ''' </summary>
    Public Overridable Property TerminabstimmungStimmen As ICollection(Of TerminabstimmungStimmen) = New HashSet(Of TerminabstimmungStimmen)
    Public Overridable Property Terminabstimmungen As Terminabstimmungen

End Class
