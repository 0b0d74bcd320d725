' Repository for AlternativeVoting. GetAlternativeVotings takes a set of alternative ids, so the
' votings of every alternative from GetMeetingAlternatives can be loaded in one call.
Namespace MeetingManagement
    Public Interface IAlternativeVotingsRepository

        Sub Add(voting As AlternativeVoting)
        Sub Delete(voting As AlternativeVoting)
        Sub MarkAsChanged(voting As AlternativeVoting)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetVoting(id As Guid) As AlternativeVoting
        Function GetAlternativeVotings(alternativeIds As IEnumerable(Of Guid)) As IEnumerable(Of AlternativeVoting)

    End Interface
End Namespace
