' A data component that exposes only the alternative-votings repository.
Namespace MeetingManagement
    Public Interface IMeetingAlternativeVotingsDataComponent

        ReadOnly Property MeetingAlternativeVotings() As IAlternativeVotingsRepository

    End Interface
End Namespace
