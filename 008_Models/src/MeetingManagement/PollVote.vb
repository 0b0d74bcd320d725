' Records one participant's vote for a poll option, together with the participant's name and
' participant type.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class PollVote

    Public Property VoteUID As Guid
    Public Property OptionUID As Guid
    Public Property ParticipantUID As Guid
    Public Property ParticipantName As String
    Public Property ParticipantType As TerminTeilnehmerarten

End Class
End Namespace
