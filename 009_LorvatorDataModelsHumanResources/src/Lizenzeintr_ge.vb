' Holds one Lizenzeintrag tying a Lizenzschlüssel, by Guid and object reference, to an integer
' FirmaId and UserId.
Option Explicit On
Option Strict On
Imports System

Partial Public Class Lizenzeinträge
    Public Property LizenzEintragUID() As Guid
    Public Property LizenzschlüsselUID() As Guid
    Public Property FirmaId() As Integer
    Public Property UserId() As Integer
    Public Property Titel() As String

    Public Overridable Property Lizenzschlüssel() As Lizenzschlüssel
End Class
