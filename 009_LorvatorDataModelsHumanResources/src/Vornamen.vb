' Stores a first name with a Boolean flag Weiblich and a Guid key.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class Vornamen
    Public Property VornameUID As Guid
    Public Property Vorname As String
    Public Property Weiblich As Boolean
End Class
