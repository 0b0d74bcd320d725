Namespace MeetingManagement
    ''' <summary>
    ''' Employment is the zero default value of this enum. The names below the three kinds are the
    ''' other names the meeting files and repositories give the same kinds.
    ''' </summary>
    Public Enum ParticipantType
        Employment
        Foreign
        ContactPerson
        Employee = Employment
        User = Employment
        Participant = Employment
        ForeignParticipant = Foreign
        Fremdeteilnehmer = Foreign
        CustomerContact = ContactPerson
        CustomerParticipant = ContactPerson
        Contact = ContactPerson
        RegisterContact = ContactPerson
        Customer = ContactPerson
    End Enum
End Namespace
