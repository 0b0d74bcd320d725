' Holds one Lebenslauf as plain properties: two Guid keys, a date, integer codes, text notes and
' an overridable reference to an ADR object.
Option Explicit On
Option Strict On
Imports System

Partial Public Class Lebensläufe
    Public Property MitarbeiterUID() As Guid
    Public Property LebenslaufUID() As Guid
    Public Property Datum() As Date
    Public Property Quelltyp() As Integer
    Public Property Sichtbarkeitslevel() As Integer
    Public Property Titel() As String
    Public Property Notiz() As String
    Public Property Bemerkung() As String
    Public Property Kommentar() As String

    Public Overridable Property ADR() As ADR
End Class
