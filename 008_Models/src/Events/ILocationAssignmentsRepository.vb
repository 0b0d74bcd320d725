' Repository for an event's location assignments, looked up by event id. It has ClearChanges but
' declares no SaveChanges.
Namespace Events
    Public Interface ILocationAssignmentsRepository

        Sub Add(ByVal assignment As LocationAssignment)
        Sub Delete(ByVal assignment As LocationAssignment)
        Sub MarkAsChanged(assignment As LocationAssignment)
        Sub ClearChanges()

        Function GetEventAssignments(eventId As Guid) As IList(Of LocationAssignment)

    End Interface
End Namespace
