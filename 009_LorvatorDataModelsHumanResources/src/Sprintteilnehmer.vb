' Records one participant of a sprint, linking a sprint and an employment by Guid and by object
' reference, with a function text, a type code and a sort position.
Imports System

Public Class Sprintteilnehmer

    Public Sub New()

    End Sub

    Public Property TeilnehmerUID As Guid
    Public Property SprintUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property Funktion As String
    Public Property Typ As Integer
    Public Property SortId As Integer
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Sprints As Sprints

End Class
