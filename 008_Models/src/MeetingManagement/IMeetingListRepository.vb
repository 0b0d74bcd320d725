' Read-only lookups returning ListMeeting items. Meetings can be found by filter, by customer
' contact, by current employment, or singly by meeting id.
Namespace MeetingManagement
    Public Interface IMeetingListRepository

        Function GetMeetings(filter As MeetingListFilter) As IEnumerable(Of ListMeeting)
        Function GetCustomerContactMeetings(contactId As Guid) As IList(Of ListMeeting)
        Function GetCurrentEmploymentMeetings(employmentId As Guid) As IEnumerable(Of ListMeeting)
        Function GetMeeting(meetingId As Guid) As ListMeeting

    End Interface
End Namespace
