' Describes one poll of a meeting, optionally tied to a top through the nullable TopUID and
' ordered by SortId.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class MeetingPoll

    Public Property PollUID As Guid
    Public Property MeetingUID As Guid
    Public Property TopUID As Guid?
    Public Property Method As Terminabstimmungsmethoden
    Public Property Name As String
    Public Property SortId As Integer

End Class
End Namespace
