' A data component that exposes only the meetings repository.
Namespace MeetingManagement
    Public Interface IMeetingsDataComponent


        ReadOnly Property Meetings() As IMeetingsRepository

    End Interface
End Namespace
