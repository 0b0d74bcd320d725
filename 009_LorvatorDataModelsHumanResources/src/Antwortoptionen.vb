' Holds one answer option with its Guid keys, text, ordering, colour, function code and Storno
' flag, linked to an Antwortmodelle and a Symbole object and a collection of PostAntworten.
Imports System
Imports System.Collections.Generic

Public Class Antwortoptionen
    Public Property AntwortUID As System.Guid
    Public Property AntwortmodellUID As System.Guid
    ''' <summary>
    ''' Nullable, unlike AntwortmodellUID, so it may hold no value.
    ''' </summary>
    Public Property SymbolUID As Nullable(Of System.Guid)
    Public Property Text As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Funktion As Integer
    Public Property Hinweis As String
    Public Property Storno As Boolean

    Public Overridable Property Antwortmodelle As Antwortmodelle
    Public Overridable Property PostAntworten As ICollection(Of PostAntworten) = New HashSet(Of PostAntworten)
    Public Overridable Property Symbole As Symbole

End Class
