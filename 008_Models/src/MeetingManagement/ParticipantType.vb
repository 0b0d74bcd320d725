Namespace MeetingManagement
    ''' <summary>
    ''' Employment is the zero default value of this enum.
    ''' </summary>
    Public Enum ParticipantType
        Employment
        Foreign
        ContactPerson
    End Enum
End Namespace
