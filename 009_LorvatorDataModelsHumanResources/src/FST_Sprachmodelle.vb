' Stores a Guid, a Bezeichnung, an Integer Priorität and nine further String properties, and holds
' the ADR_Sprachmodelle records linked to it. The constructor starts that collection as an empty
' HashSet.
Imports System.ComponentModel.DataAnnotations

Public Class FST_Sprachmodelle

    Sub New()
        Me.ADR_Sprachmodelle = New HashSet(Of ADR_Sprachmodelle)
    End Sub

    Public Property SprachmodellUID As Guid
    Public Property Bezeichnung As String

    Public Property Priorität As Integer
    ''' <summary>
    ''' Begrüssung through OffeneArbeitszeiten are plain Strings with no constraints here, so any of
    ''' them may be Nothing.
    ''' </summary>
    Public Property Begrüssung As String
    Public Property Kommt As String
    Public Property PauseStart As String
    Public Property PauseEnde As String
    Public Property Geht As String
    Public Property NeueNachrichten As String
    Public Property WichtigeDokumente As String
    Public Property OffenePlanzeiten As String
    Public Property OffeneArbeitszeiten As String

    Public Overridable Property ADR_Sprachmodelle As ICollection(Of ADR_Sprachmodelle)

End Class
