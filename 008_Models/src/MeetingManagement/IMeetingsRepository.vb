Namespace MeetingManagement
    ''' <summary>
    ''' Declares only member signatures; all behavior comes from whichever class implements this
    ''' interface.
    ''' </summary>
    Public Interface IMeetingsRepository

        Sub Add(meeting As Meeting)
        Sub Delete(meeting As Meeting)
        Sub MarkAsChanged(meeting As Meeting)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetMeeting(id As Guid) As Meeting
        ''' <summary>
        ''' The implementation decides how results handle duplicate or unknown ids, and in what
        ''' order they come back.
        ''' </summary>
        Function GetMeetings(ids As IEnumerable(Of Guid)) As IEnumerable(Of Meeting)
        ''' <summary>
        ''' Meeting templates, loaded without any id filter.
        ''' </summary>
        Function GetMeetingTemplates() As IList(Of Meeting)

    End Interface
End Namespace
