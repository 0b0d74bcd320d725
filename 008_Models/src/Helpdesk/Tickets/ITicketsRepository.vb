Namespace Helpdesk.Tickets
    ''' <summary>
    ''' THe repository to access tickets of the helpdesk.
    ''' </summary>
    Public Interface ITicketsRepository

        ''' <summary>
        ''' Add a new ticket to the unit of work.
        ''' </summary>
        ''' <param name="ticket">The ticket to be added.</param>
        Sub Add(ticket As TicketItem)

        ''' <summary>
        ''' Delete a ticket from the unit or work.
        ''' </summary>
        ''' <param name="ticket">The ticket to be deleted.</param>
        Sub Remove(ticket As TicketItem)

        ''' <summary>
        ''' Mark a ticket as changed.
        ''' </summary>
        ''' <param name="ticket">The ticket to be marked as changed.</param>
        Sub MarkAsChanged(ticket As TicketItem)

        ''' <summary>
        ''' Discard all changes.
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Save all changes.
        ''' </summary>
        Sub SaveChanges()

        ''' <summary>
        ''' Gets all tickets matching the given filter settings.
        ''' </summary>
        ''' <param name="filter">The filter settings.</param>
        ''' <returns>The matching tickets.</returns>
        Function GetListTickets(filter As TicketFilterParameters) As IList(Of TicketItem)

    End Interface
End Namespace
