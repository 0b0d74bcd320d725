' Counts how many events, meetings, projects, room reservations and tasks refer to one contact, so
' a caller can see where that contact is still in use. GetContactLinkCounts opens a single
' read-only context and runs five count queries built by the shared helpers. Each helper returns
' the IDs of the linked records as an IQueryable, so the counting happens in the database and no
' rows are loaded. The factory passed to the constructor is the only state and creates a new
' context on each call.
Imports ViewModels.CustomerManagement.Commands
Imports Lorvator.DataModels.HumanResources

Namespace Customers
    Public Structure GetContactLinksCommand
        Implements IGetContactLinksCommand

        ''' <summary>
        ''' Stays Nothing in a default-initialised instance of the structure, which skips the
        ''' constructor's null check.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
        End Sub

        Public Function GetContactLinkCounts(contactId As Guid) As ContactLinkCounts Implements IGetContactLinksCommand.GetContactLinkCounts
            ' Guards against a default structure instance, whose factory was never set, before it
            ' is invoked.
            If _contextFactory Is Nothing Then
                Throw New InvalidOperationException("contextFactory is not set. Please use correct constructor.")
            End If

            Using context = _contextFactory()
                context.SetAsReadOnly()

                ' Opening the connection explicitly keeps it open for all five counts, so the
                ' context does not open and close it around each query.
                context.Database.Connection.Open()

                Dim eventsCount = GetEventsQuery(context, contactId).Count
                Dim meetingsCount = GetMeetingsQuery(context, contactId).Count
                Dim projectsCount = GetProjectsQuery(context, contactId).Count
                Dim roomReservationsCount = GetRoomReservationsQuery(context, contactId).Count
                Dim taskCount = GetTasksQuery(context, contactId).Count

                Return New ContactLinkCounts() With {
                    .Events = eventsCount,
                    .Meetings = meetingsCount,
                    .Projects = projectsCount,
                    .RoomReservations = roomReservationsCount,
                    .Tasks = taskCount
                }
            End Using
        End Function

        ''' <summary>
        ''' Takes events where the contact is either of the two event contacts, plus events where
        ''' the contact is the contact for one of the event's functions.
        ''' </summary>
        Private Shared Function GetEventsQuery(context As Entities, contactId As Guid) As IQueryable(Of Guid)
            Dim eventQuery = context.EventsSet _
                .Where(Function(ev) ev.Ansprechpartner1UID = contactId _
                                    OrElse ev.Ansprechpartner2UID = contactId _
                                    OrElse False) _
                .Select(Function(ev) ev.EventUID)

            Dim eventFunctionsQuery = context.EventFunctionsSet _
                .Where(Function(fun) fun.AnsprechpartnerUID = contactId _
                            OrElse False) _
                .Select(Function(fun) fun.EventUID)

            ' Union removes duplicate IDs, so an event that links the contact in both ways counts
            ' once. If the contact is on event A directly and on functions of A and B, the count
            ' is 2.
            Return eventQuery.Union(eventFunctionsQuery)
        End Function

        ''' <summary>
        ''' Unlike the event query, this one does not remove duplicates, so a meeting with several
        ''' participant rows for the contact counts once per row.
        ''' </summary>
        Private Shared Function GetMeetingsQuery(context As Entities, contactId As Guid) As IQueryable(Of Guid)
            Dim meetingsByCustomerParticipantQuery = context.TerminKundenTeilnehmerSet _
                .Where(Function(meeting) meeting.AnsprechpartnerUID = contactId)
            Return meetingsByCustomerParticipantQuery.Select(Function(meeting) meeting.TerminUID)
        End Function

        Private Shared Function GetProjectsQuery(context As Entities, contactId As Guid) As IQueryable(Of Guid)
            Dim projectsQuery = context.KundenprojektpartnerSet _
                .Where(Function(project) project.AnsprechpartnerUID = contactId)
            Return projectsQuery.Select(Function(project) project.ProjektUID)
        End Function

        Private Shared Function GetRoomReservationsQuery(context As Entities, contactId As Guid) As IQueryable(Of Guid)
            Return context.RaumreservierungenSet _
                .Where(Function(res) res.AnsprechpartnerUID = contactId _
                       OrElse False) _
                .Select(Function(res) res.ReservierungUID)
        End Function

        ''' <summary>
        ''' A task that names the contact in more than one of the three columns is still a single
        ''' row, so it counts once.
        ''' </summary>
        Private Shared Function GetTasksQuery(context As Entities, contactId As Guid) As IQueryable(Of Guid)
            Return context.TasksSet _
                .Where(Function(task) task.BearbeiterKundeUID = contactId _
                       OrElse task.BearbeiterPartnerUID = contactId _
                       OrElse task.AnsprechpartnerUID = contactId _
                       OrElse False) _
                .Select(Function(task) task.TaskUID)
        End Function

    End Structure
End Namespace
