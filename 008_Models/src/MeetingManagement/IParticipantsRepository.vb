' Repository for meeting participants. It lists the participants of one meeting, or every
' participation of one participant filtered by TerminTeilnehmerarten.
Imports HumanResourcesEnums

Namespace MeetingManagement
    Public Interface IParticipantsRepository

        Sub Add(participant As Participant)
        ''' <summary>
        ''' ForeignParticipant has its own Add overload, while Delete and MarkAsChanged accept only
        ''' Participant.
        ''' </summary>
        Sub Add(foreign As ForeignParticipant)
        Sub Delete(participant As Participant)
        Sub MarkAsChanged(participant As Participant)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetParticipant(id As Guid) As Participant
        Function GetParticipants(meetingId As Guid) As IEnumerable(Of Participant)
        Function GetParticipations(participantId As Guid, type As TerminTeilnehmerarten) As IEnumerable(Of Participant)

    End Interface
End Namespace
