' Stores one Guid-keyed record tied to an ErfassungUID and an ErfasserUID, with two DateTime
' values, integer codes and a version string. The constructor fills Durchführungsantworten with an
' empty HashSet, so callers can add to it without a null check. The three single references stay
' Nothing until they are assigned.
Imports System

Public Class FragebogenDurchführungen

    Public Sub New()
        Me.Durchführungsantworten = New HashSet(Of Durchführungsantworten)

    End Sub

    Public Property DurchführungUID As Guid
    Public Property ErfassungUID As Guid
    Public Property ErfasserUID As Guid
    Public Property Typ As Integer
    Public Property Beginn As DateTime
    Public Property Erledigt As DateTime
    Public Property ErfassungsArt As Integer
    Public Property ProgId As Integer
    Public Property ProgVersion As String
    Public Property Status As Integer

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Durchführungsantworten As ICollection(Of Durchführungsantworten)
    Public Overridable Property FragebogenErfassungen As FragebogenErfassungen

End Class
