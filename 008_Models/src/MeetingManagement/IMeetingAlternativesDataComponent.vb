' A data component that exposes only the meeting-alternatives repository.
Namespace MeetingManagement
    Public Interface IMeetingAlternativesDataComponent

        ReadOnly Property MeetingAlternatives() As IMeetingAlternativesRepository

    End Interface
End Namespace
