' Reminder entity bound to one employment by a required key, pointing at its target through the
' LinkTyp and LinkUID pair.
Imports System.Data.Entity

Public Class Erinnerungen
    Public Property ErinnerungUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property LinkTyp As Int32
    Public Property LinkUID As Guid
    Public Property ErsteErinnerungAm As Date
    Public Property ErinnerungAm As Date
    Public Property NotifyLevel As Int32
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
End Class
