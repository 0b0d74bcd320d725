' A data component that exposes the meeting participants repository through the
' Meeting_Participants property.
Namespace MeetingManagement
    Public Interface IParticipantsDataComponent

        ReadOnly Property Meeting_Participants() As IParticipantsRepository

    End Interface
End Namespace
