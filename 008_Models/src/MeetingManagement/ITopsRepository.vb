' Repository for MeetingTop. It reads tops singly or per meeting and hands out new Guids.
Namespace MeetingManagement
    Public Interface ITopsRepository

        Sub Add(top As MeetingTop)
        Sub Delete(top As MeetingTop)
        Sub MarkAsChanged(top As MeetingTop)
        Sub ClearChanges()
        Sub SaveChanges()

        ''' <summary>
        ''' Supplies a Guid for a new top from the repository.
        ''' </summary>
        Function GetNewUniqueId() As Guid
        Function GetTop(id As Guid) As MeetingTop
        Function GetMeetingTops(meetingUID As Guid) As IEnumerable(Of MeetingTop)

    End Interface
End Namespace
