' Link record joining a Termine entry to an ADR_Beschäftigungen through TerminUID and
' BeschäftigungUID, with SortId for ordering and integer TeilnahmeStatus and Typ codes.
Imports HumanResourcesEnums
Public Class TerminTeilnehmer
    Public Property TerminTeilnehmerUID As Guid
    Public Property TerminUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property SortId As Integer
    Public Property TeilnahmeStatus As Integer
    Public Property Funktion As String
    Public Property Typ As Integer

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property Termine As Termine

End Class
