' Record of one integer Voting value and a note given by an ADR_Beschäftigungen for a
' Terminalternativen, linked through BeschäftigungUID and AlternativeUID.
Imports HumanResourcesEnums
Public Class TerminVotings
    Public Property VotingUID As Guid
    Public Property AlternativeUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property Voting As Integer
    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property Terminalternativen As Terminalternativen

End Class
