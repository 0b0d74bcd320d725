Imports Models.Common
Imports Models.Assignment
Imports Models.Cashbook
Imports Models.CustomerManagement
Imports Models.Documents
Imports Models.MeetingManagement
Imports Models.TaskManagement
Imports Models.TaskManagement.Tags

Namespace Helpdesk.Tickets

    ''' <summary>
    ''' Unit of work needed for handling tickets.
    ''' </summary>
    ''' <remarks>
    ''' Tickets are based uppon Aufgaben and Sprints. Therefore the unit of work needs
    ''' repositories from both tasks and sprints.
    ''' Sprint's and Aufgaben are unit's in themself. Means, that handling the handling of 
    ''' tasks in sprints does not require the open or use of only one SINGLE unit of work.
    ''' So a ticket can be assigned to a task and a task an be assigned to the sprint.
    ''' The result is, that creating tickets and the handling of them is a complete
    ''' seperated unit. 
    ''' So we need a new unit of work handling that sepration.
    ''' </remarks>
    Public Interface ITicketsUnitOfWork

        ''' <summary>
        ''' A repository for tickets.
        ''' </summary>
        ReadOnly Property Tickets() As ITicketsRepository

        ''' <summary>
        ''' A repository for links of tickets.
        ''' </summary>
        ReadOnly Property TicketLinks() As ITicketLinksRepository

        ''' <summary>
        ''' A repository for detail info's of tickets.
        ''' </summary>
        ReadOnly Property TicketItemDetails() As ITicketItemDetailsRepository

        ''' <summary>
        ''' A repository for tags related to the editor.
        ''' </summary>
        ReadOnly Property Tags() As TaskManagement.Tags.ITagsRepository

        ''' <summary>
        ''' Clears all changes made by the unit of work.
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Save the changes made by the unit of work.
        ''' </summary>
        Sub SaveChanges()

    End Interface
End Namespace
