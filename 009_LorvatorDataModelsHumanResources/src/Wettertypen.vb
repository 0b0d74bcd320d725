' Plain record of an integer ID with three strings: Titel, Bild1, Bild2.
Partial Public Class Wettertypen

    Public Property ID As Integer

    Public Property Titel As String

    Public Property Bild1 As String

    Public Property Bild2 As String

End Class
