' Holds four byte arrays and a Fragebögen reference for one FragebogenUID; the constructor sets
' nothing, so all start as Nothing.
Imports System

Public Class FragebogenBilder

    Public Sub New()

    End Sub

    Public Property FragebogenUID As Guid
    Public Property Symbol16 As Byte()
    Public Property Symbol24 As Byte()
    Public Property Symbol32 As Byte()
    Public Property Bild As Byte()

    Public Overridable Property Fragebögen As Fragebögen

End Class
