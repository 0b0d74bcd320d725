' Describes a poll on a Termine entry that may also point to a TerminTops item. It owns its
' options in a set that starts empty and is ordered by SortId.
Option Strict On
Option Explicit On


Public Class Terminabstimmungen

    Public Property AbstimmungUID As Guid 'AbstimmungUID
    ''' <summary>
    ''' Nullable, so a poll can exist without a TerminTops link, while TerminUID is a non-nullable
    ''' Guid.
    ''' </summary>
    Public Property TopUID As Guid? 'TopUID
    Public Property Titel As String 'Titel
    Public Property SortId As Integer 'SortId
    Public Property Methode As Integer 'Methode
    Public Property TerminUID As Guid 'TerminUID

    Public Overridable Property TerminTops As TerminTops
    Public Overridable Property TerminabstimmungOptionen As ICollection(Of TerminabstimmungOptionen) = New HashSet(Of TerminabstimmungOptionen)
    Public Overridable Property Termine As Termine

End Class
