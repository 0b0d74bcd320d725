''' <summary>
''' Defines an answer model with name, code, order, colour and an Aktuell flag. The constructor
''' starts Antwortoptionen empty, so options can be added right away.
''' </summary>
Public Class Antwortmodelle
    Public Sub New()
        Me.Antwortoptionen = New HashSet(Of Antwortoptionen)()
    End Sub

    Public Property ModellUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Aktuell As Boolean

    Public Overridable Property Antwortoptionen As ICollection(Of Antwortoptionen)

End Class
