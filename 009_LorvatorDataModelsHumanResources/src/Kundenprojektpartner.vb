''' <summary>
''' Attaches an Ansprechpartner to a Kundenprojekte entry through AnsprechpartnerUID and ProjektUID,
''' and carries a free-text Funktion and an integer SortId.
''' </summary>
Public Class Kundenprojektpartner
    Public Property ProjektpartnerUID As Guid
    Public Property ProjektUID As Guid
    Public Property AnsprechpartnerUID As Guid
    Public Property SortId As Integer
    Public Property Funktion As String


    Public Overridable Property Ansprechpartner As Ansprechpartner
    Public Overridable Property Kundenprojekte As Kundenprojekte

End Class
