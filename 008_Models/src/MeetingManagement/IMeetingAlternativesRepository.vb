' Repository for MeetingAlternative. It reads one alternative by id, or all alternatives for a set
' of meeting ids in a single call.
Namespace MeetingManagement
    Public Interface IMeetingAlternativesRepository

        Sub Add(alternative As MeetingAlternative)
        Sub Delete(alternative As MeetingAlternative)
        Sub MarkAsChanged(alternative As MeetingAlternative)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetAlternative(id As Guid) As MeetingAlternative
        Function GetMeetingAlternatives(meetingIds As IEnumerable(Of Guid)) As IEnumerable(Of MeetingAlternative)

    End Interface
End Namespace
