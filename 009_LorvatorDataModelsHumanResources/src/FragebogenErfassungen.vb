' Stores one Guid-keyed record linking a FragebogenUID and a BeschäftigungUID, with two optional
' Guid values, one required and one optional DateTime, integer codes, a string and a Storno flag.
' It holds three separate ADR_Beschäftigungen references and one Fragebögen reference. It also
' holds a FragebogenDurchführungen collection, which the constructor starts as an empty HashSet so
' it is not Nothing on a new instance.
Imports System

Public Class FragebogenErfassungen

    Public Sub New()
        Me.FragebogenDurchführungen = New HashSet(Of FragebogenDurchführungen)

    End Sub

    Public Property ErfassungUID As Guid
    Public Property FragebogenUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property Leiter1UID As Nullable(Of Guid)
    Public Property Leiter2UID As Nullable(Of Guid)
    Public Property Fällig As DateTime
    Public Property ErinnerungAb As Nullable(Of DateTime)
    Public Property ErinnerungsTyp As Integer
    Public Property Status As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property Notiz As String
    Public Property Storno As Boolean

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen
    Public Overridable Property Fragebögen As Fragebögen
    Public Overridable Property FragebogenDurchführungen As ICollection(Of FragebogenDurchführungen)

End Class
