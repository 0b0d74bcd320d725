' Holds one Lesevermerk: a Guid key, a BeschäftigungUID with its ADR_Beschäftigungen reference, an
' integer LinkTyp paired with LinkUID, the GelesenAm date and integer codes.
Option Explicit On
Option Strict On
Imports System

Partial Public Class Lesevermerke
    Public Property VermerkUID() As Guid
    Public Property BeschäftigungUID() As Guid
    Public Property LinkTyp() As Integer
    Public Property LinkUID() As Guid
    Public Property GelesenAm() As Date
    Public Property ProgId() As Integer
    Public Property Notiz() As String
    Public Property Anzeigestatus() As Integer

    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen
End Class
