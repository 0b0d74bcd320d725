' A data component for meeting tops. The property MeetingTops is typed ITopsRepository.
Namespace MeetingManagement
    Public Interface IMeetingTopsDataComponent

        ReadOnly Property MeetingTops() As ITopsRepository

    End Interface
End Namespace
