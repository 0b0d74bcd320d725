Namespace Helpdesk.Tickets

    ''' <summary>
    ''' A repository to access ticket item details.
    ''' </summary>
    Public Interface ITicketItemDetailsRepository

        ''' <summary>
        ''' Gets the detail for a ticket.
        ''' </summary>
        ''' <param name="item">The ticket to get the details of.</param>
        ''' <returns>The detail.</returns>
        Function GetDetail(item As TicketItem) As TicketDetail

        ''' <summary>
        ''' Gets the detail for a task.
        ''' </summary>
        ''' <param name="item">The task to get the details of.</param>
        ''' <returns>The detail.</returns>
        Function GetDetail(item As TaskItem) As TaskDetail

        ''' <summary>
        ''' Gets the detail for a meeting.
        ''' </summary>
        ''' <param name="item">The meeting to get the details of.</param>
        ''' <returns>The detail.</returns>
        Function GetDetail(item As MeetingItem) As MeetingDetail

        ''' <summary>
        ''' Marks the detail as changed.
        ''' </summary>
        ''' <param name="item">The detail that has been changed.</param>
        Sub MarkDetailAsChanged(item As TicketDetail)

        ''' <summary>
        ''' Clears all changes.
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Saves all changes.
        ''' </summary>
        Sub SaveChanges()
    End Interface
End Namespace
