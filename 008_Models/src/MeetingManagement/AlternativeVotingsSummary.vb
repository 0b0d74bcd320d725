' Pairs one voting choice with its vote count, as plain data.
Namespace MeetingManagement
Public Class AlternativeVotingsSummary
    Public Property Voting As HumanResourcesEnums.TerminAlternativeVoting
    Public Property Votes As Integer

End Class
End Namespace
