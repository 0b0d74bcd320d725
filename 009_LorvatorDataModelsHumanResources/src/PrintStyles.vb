' Entity holding a named print style: font name, size and flags, colours stored as Integer values,
' and type, size and colour for a top and bottom line. The constructor starts Vorgangspositionen
' as an empty HashSet, so positions can be added without a null check. The Overridable navigation
' lets Entity Framework substitute a lazy-loading proxy.
Partial Public Class PrintStyles

    Public Sub New()
        Me.Vorgangspositionen = New HashSet(Of Vorgangspositionen)
    End Sub

    Public Property PrintStyleUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property Fett As Boolean
    Public Property Kursiv As Boolean
    Public Property Unterstrichen As Boolean
    Public Property Durchgestrichen As Boolean
    Public Property Schriftgröße As Single
    Public Property Schriftart As String
    Public Property Hintergrundfarbe As Integer
    Public Property Schriftfarbe As Integer
    Public Property TopTyp As Integer
    Public Property TopGröße As Single
    Public Property TopFarbe As Integer
    Public Property BottomTyp As Integer
    Public Property BottomGröße As Single
    Public Property BottomFarbe As Integer

    Public Overridable Property Vorgangspositionen As ICollection(Of Vorgangspositionen)

End Class
