Namespace Helpdesk.Tickets

    ''' <summary>
    ''' The repository to access linked info to tickets.
    ''' </summary>
    Public Interface ITicketLinksRepository

        ''' <summary>
        ''' Gets all tasks related to the given ticket id's.
        ''' </summary>
        ''' <param name="ticketIds">The id's to find tasks to.</param>
        ''' <returns>The linked tasks.</returns>
        Function GetLinkedTaskItems(ticketIds As IEnumerable(Of Guid)) As IList(Of TaskItem)

        ''' <summary>
        ''' Gets all meetings related to the given id's of tickets and tasks.
        ''' </summary>
        ''' <param name="ticketIds">The id's to find meetings to.</param>
        ''' <param name="taskIds">The id's to find meetings to.</param>
        ''' <returns>The linked meetings.</returns>
        Function GetLinkedMeetingItems(ticketIds As IEnumerable(Of Guid), taskIds As IEnumerable(Of Guid)) As IList(Of MeetingItem)

    End Interface
End Namespace
