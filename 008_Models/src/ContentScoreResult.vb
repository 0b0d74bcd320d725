' Plain data record placing one named, colored object at an X/Y position with a size.
Imports System

Public Class ContentScoreResult
    Public Property ObjectId As Guid
    Public Property ObjectName As String
    Public Property ObjectColor As Integer
    Public Property X As Single
    Public Property Y As Single
    Public Property Size As Single
End Class
