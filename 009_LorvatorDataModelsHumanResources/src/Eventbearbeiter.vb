' Assignment row joining one event to one employment, carrying a Funktion number and a note, with
' navigations to both ends.
Imports System.Data.Entity

Public Class Eventbearbeiter
    Public Property ZuweisungUID As Guid
    Public Property EventUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property Funktion As Int32
    Public Property Notiz As String
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Events As Events
End Class
