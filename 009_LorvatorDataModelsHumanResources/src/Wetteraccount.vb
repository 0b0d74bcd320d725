' Holds one account's e-mail, password, project name and project ID as plain strings under a Guid
' key.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class Wetteraccount
    Public Property WetteraccountUID As Guid
    Public Property eMail As String
    Public Property Passwort As String
    Public Property Projektname As String
    Public Property ProjektID As String
End Class
