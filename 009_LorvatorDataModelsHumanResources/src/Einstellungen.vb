' Holds one record of string values keyed by Guids and integer type codes, plus a set of related
' FST_Benutzer objects.
Imports System
Imports System.Collections.Generic

Public Class Einstellungen
    Public Sub New()
        ' Starting with an empty set lets callers add users right after New without a Nothing
        ' check.
        Me.FST_Benutzer = New HashSet(Of FST_Benutzer)()
    End Sub

    Public Property EinstellungUID As System.Guid
    Public Property LinkUID As System.Guid
    Public Property LinkTyp As Integer
    Public Property Typ As Integer
    Public Property SystemId As String
    Public Property Wert As String
    Public Property Wertgruppe As String

    Public Overridable Property FST_Benutzer As ICollection(Of FST_Benutzer)

End Class
