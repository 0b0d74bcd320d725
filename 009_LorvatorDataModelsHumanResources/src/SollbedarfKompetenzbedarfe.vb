' Pairs a KompetenzUID and an integer Mindestwert with one Sollbedarfe entry through
' SollbedarfUID, plus Overridable related-object references.
Imports System

Public Class SollbedarfKompetenzbedarfe
    Public Property KompetenzbedarfUID As Guid
    Public Property SollbedarfUID As Guid
    Public Property KompetenzUID As Guid
    Public Property Mindestwert As Integer


    Public Overridable Property FST_Properties As FST_Properties
    Public Overridable Property Sollbedarfe As Sollbedarfe
End Class
