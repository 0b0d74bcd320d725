' Flat holder that joins one participant's function in an employment with a meeting's times,
' address, group and category, plus a participation state from the imported enum. Callers fill and
' read every property directly; the class has no logic.
Imports HumanResourcesEnums

Namespace Solrotro
    Public Class EmploymentMeetingParticipations
        Public Property ParticipantUID As Guid
        Public Property [Function] As String
        Public Property EmploymentUID As Guid
        Public Property EmploymentName As String
        Public Property MeetingUID As Guid
        Public Property MeetingName As String
        Public Property ParticipationState As TerminTeilnahmeStatus
        Public Property MeetingStart As DateTime
        Public Property MeetingEnd As DateTime
        ''' <summary>
        ''' IsMeetingDateSet is kept apart from MeetingStart and MeetingEnd because DateTime fields
        ''' cannot be empty.
        ''' </summary>
        Public Property IsMeetingDateSet As Boolean
        Public Property MeetingPostCode As String
        Public Property MeetingPlace As String
        Public Property MeetingStreet As String
        Public Property GroupName As String
        Public Property CategoryName As String
        Public Property CategoryColor As Integer
    End Class
End Namespace
