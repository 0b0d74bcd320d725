' Keeps pending additions, edits and deletions of event-to-location assignments in memory,
' overlays them on database rows when reading, and writes them into a caller-supplied Entities
' context. Add, MarkAsChanged and Delete fill three pending sets. GetEventAssignments loads joined
' rows, drops those with pending edits or deletions, then appends the pending changed and new
' items for the event. SaveChanges stages edits, deletions and inserts on the given context, and
' ClearChanges empties the sets.
Imports System.Data.Entity
Imports Models.Events
Imports Lorvator.DataModels.HumanResources

Namespace Events
    Public Class LocationAssignmentsRepository
        Implements ILocationAssignmentsRepository

        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Items queued by Add never land here, because MarkAsChanged ignores them and their
        ''' current values are inserted at save anyway.
        ''' </summary>
        Private _changedAssignments As New HashSet(Of LocationAssignment)
        ''' <summary>
        ''' Deletions are held as ids only, since rows are later removed by id.
        ''' </summary>
        Private _deletedAssignments As New HashSet(Of Guid)
        Private _newAssignments As New HashSet(Of LocationAssignment)

        Public Sub New(ByVal contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(ByVal assignment As LocationAssignment) Implements ILocationAssignmentsRepository.Add
            If assignment Is Nothing Then Return

            _newAssignments.Add(assignment)
        End Sub

        Public Sub Delete(ByVal assignment As LocationAssignment) Implements ILocationAssignmentsRepository.Delete
            ' Deleting the same id twice is a no-op.
            If assignment Is Nothing OrElse _deletedAssignments.Contains(assignment.AssignmentId) Then Return

            ' A queued new item is simply dropped, so nothing reaches the database for it; only
            ' stored items need a recorded deletion.
            If _newAssignments.Contains(assignment) Then
                _newAssignments.Remove(assignment)
            Else
                _deletedAssignments.Add(assignment.AssignmentId)
            End If

            ' Also discards any pending edit, so a deleted item is not written back as changed.
            _changedAssignments.Remove(assignment)
        End Sub

        Public Sub MarkAsChanged(ByVal assignment As LocationAssignment) Implements ILocationAssignmentsRepository.MarkAsChanged
            If assignment Is Nothing OrElse _newAssignments.Contains(assignment) Then Return

            _changedAssignments.Add(assignment)
        End Sub

        Public Function GetEventAssignments(ByVal eventId As Guid) As IList(Of LocationAssignment) Implements ILocationAssignmentsRepository.GetEventAssignments
            Dim assignments As List(Of LocationAssignment) = Me.GetAssignments(Function(x) x.EventUID = eventId)

            ' Example: stored rows A and B, A marked changed, B deleted; both are removed from the
            ' loaded list, then A is re-added from memory with its edited values. The database
            ' filter uses EventUID, but the in-memory filter uses the edited EventId, so an
            ' assignment moved to another event drops out of this list.
            Dim modifiedOrDeletedIds = New HashSet(Of Guid)(_changedAssignments.Select(Function(x) x.AssignmentId).Union(_deletedAssignments))
            assignments.RemoveAll(Function(x) modifiedOrDeletedIds.Contains(x.AssignmentId))

            Dim eventFilter As Func(Of LocationAssignment, Boolean) = Function(assignment) assignment.EventId = eventId

            assignments.AddRange(_changedAssignments.Where(eventFilter))
            assignments.AddRange(_newAssignments.Where(eventFilter))

            Return assignments
        End Function

        ''' <summary>
        ''' Same merge as the overload above, but it queries through the caller's context, which is
        ''' neither disposed nor marked read-only here.
        ''' </summary>
        Public Function GetEventAssignments(ByVal context As Entities, ByVal eventId As Guid) As IList(Of LocationAssignment)
            Dim assignments As List(Of LocationAssignment) = Me.GetAssignments(context, Function(x) x.EventUID = eventId)

            Dim modifiedOrDeletedIds = New HashSet(Of Guid)(_changedAssignments.Select(Function(x) x.AssignmentId).Union(_deletedAssignments))
            assignments.RemoveAll(Function(x) modifiedOrDeletedIds.Contains(x.AssignmentId))

            Dim eventFilter As Func(Of LocationAssignment, Boolean) = Function(assignment) assignment.EventId = eventId

            assignments.AddRange(_changedAssignments.Where(eventFilter))
            assignments.AddRange(_newAssignments.Where(eventFilter))

            Return assignments
        End Function

        Private Function GetAssignments(ByVal query As Linq.Expressions.Expression(Of Func(Of Eventlocations, Boolean))) As List(Of LocationAssignment)
            ' ToList materializes the rows before Using disposes the per-call context.
            Using context As Entities = _contextFactory()
                context.SetAsReadOnly()
                Return GetAssignments(context, query)
            End Using
        End Function

        Private Function GetAssignments(ByVal context As Entities, ByVal query As Linq.Expressions.Expression(Of Func(Of Eventlocations, Boolean))) As List(Of LocationAssignment)
            ' Inner join: an assignment row whose LocationUID has no match in LocationsSet is left
            ' out of the result.
            Return context _
                .EventlocationsSet _
                .Where(query) _
                .Join(
                    context.LocationsSet,
                    Function(ass As Eventlocations) ass.LocationUID,
                    Function(location As Locations) location.LocationUID,
                    Function(ass As Eventlocations, location As Locations) New LocationAssignment With {
                        .AssignmentId = ass.ZuweisungUID,
                        .City = location.Ort,
                        .EventId = ass.EventUID,
                        .Latitude = location.Latitude,
                        .LocationId = location.LocationUID,
                        .LocationName = location.Bezeichnung,
                        .LocationSortId = location.SortId,
                        .Longitude = location.Longitude,
                        .Note = ass.Notiz,
                        .PostCode = location.PLZ,
                        .Street = location.Strasse
                    }) _
                .ToList
        End Function

        Public Sub ClearChanges() Implements ILocationAssignmentsRepository.ClearChanges
            _changedAssignments.Clear()
            _deletedAssignments.Clear()
            _newAssignments.Clear()
        End Sub

        Public Sub SaveChanges(ByVal context As Entities)
            ' Edits, then deletions, then inserts are only staged on the context; the caller must
            ' save the context and then call ClearChanges, since the sets are not emptied here.
            ' Empty sets skip their query.
            If _changedAssignments.Count > 0 Then SaveChangedAssignments(context)
            If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(context)
            If _newAssignments.Count > 0 Then SaveNewAssignments(context)
        End Sub

        Private Sub SaveChangedAssignments(ByVal context As Entities)
            Dim changedAssignmentIds = _changedAssignments.Select(Function(x) x.AssignmentId)

            ' Fetches all edited rows in one query keyed by id; Contains on the id sequence
            ' becomes an IN filter in Entity Framework.
            Dim entityAssignments As Dictionary(Of Guid, Eventlocations) = context _
                .EventlocationsSet _
                .Where(Function(x) changedAssignmentIds.Contains(x.ZuweisungUID)) _
                .ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)

            Dim databaseAssignment As Eventlocations = Nothing

            For Each assignment As LocationAssignment In _changedAssignments

                ' A changed item whose row no longer exists is skipped silently.
                If Not entityAssignments.TryGetValue(assignment.AssignmentId, databaseAssignment) Then Continue For

                databaseAssignment.EventUID = assignment.EventId
                databaseAssignment.LocationUID = assignment.LocationId
                databaseAssignment.Notiz = assignment.Note
            Next
        End Sub

        Private Sub SaveDeletedAssignments(ByVal context As Entities)
            ' Loads the matching rows and then removes them; ids with no row simply match nothing.
            context.EventlocationsSet.RemoveRange((From assignment In context.EventlocationsSet Where _deletedAssignments.Contains(assignment.ZuweisungUID)).ToList)
        End Sub

        Private Sub SaveNewAssignments(ByVal context As Entities)
            ' The model's AssignmentId becomes the new row's key, so later edits and deletions of
            ' that item find the same row.
            context.EventlocationsSet.AddRange(
                _newAssignments.Select(
                    Function(ass As LocationAssignment) New Eventlocations With {
                                        .EventUID = ass.EventId,
                                        .LocationUID = ass.LocationId,
                                        .Notiz = ass.Note,
                                        .ZuweisungUID = ass.AssignmentId}))
        End Sub
    End Class
End Namespace
