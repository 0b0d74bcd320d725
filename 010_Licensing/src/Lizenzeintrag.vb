''' <summary>
''' One module or limit of a licence: its number, description, function text, whether it is a
''' module (else a limit), whether it is shown, and its value.
''' </summary>
Public Class Lizenzeintrag
    Public Property Index As Integer
    Public Property Beschreibung As String
    Public Property Funktion As String
    Public Property IstModul As Boolean
    Public Property IstSichtbar As Boolean
    Public Property Wert As Integer

    Public Sub New(Index As Integer, Beschreibung As String, Funktion As String, IstModul As Boolean, IstSichtbar As Boolean, Wert As Integer)
        Me.Index = Index
        Me.Beschreibung = Beschreibung
        Me.Funktion = Funktion
        Me.IstModul = IstModul
        Me.IstSichtbar = IstSichtbar
        Me.Wert = Wert
    End Sub
End Class
