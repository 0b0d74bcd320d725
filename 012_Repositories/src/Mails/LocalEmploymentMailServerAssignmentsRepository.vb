' Tracks pending inserts, updates and deletes of employment-to-mail-server assignments in memory
' and writes them to a LiteDB collection on demand. Add, MarkAsChanged and Delete only edit three
' pending sets. SaveChanges opens a database from the factory, applies updates, then deletes, then
' inserts, and finally clears the sets. Reads go straight to the database and do not see unsaved
' changes.
Imports System.Collections.Generic
Imports LiteDB
Imports Models.Mails
Namespace Mails
Public Class LocalEmploymentMailServerAssignmentsRepository
    Implements Models.Mails.IEmploymentMailServerAssignment

    Public Const dbTableName As String = "employmentMailServerAssignments"

    ReadOnly _dbFactory As Func(Of LiteDatabase)

    ''' <summary>
    ''' Membership in these sets uses the assignment type's equality, so adding or marking the same
    ''' item twice has no further effect.
    ''' </summary>
    Private _newAssignments As New HashSet(Of EmploymentMailServerAssignment)
    Private _changedAssignments As New HashSet(Of EmploymentMailServerAssignment)
    Private _deletedAssignments As New HashSet(Of Guid)

    Public Sub New(dbFactory As Func(Of LiteDatabase))
        If dbFactory Is Nothing Then Throw New ArgumentNullException(NameOf(dbFactory))
        _dbFactory = dbFactory
    End Sub

    Public Sub Add(assignment As EmploymentMailServerAssignment) Implements IEmploymentMailServerAssignment.Add

        If assignment Is Nothing Then Exit Sub

        If _newAssignments.Contains(assignment) Then
            Exit Sub
        End If

        _newAssignments.Add(assignment)

    End Sub

    Public Sub Delete(assignment As EmploymentMailServerAssignment) Implements IEmploymentMailServerAssignment.Delete

        If assignment Is Nothing Then Exit Sub

        ' An assignment deleted before it was ever saved is simply dropped from the insert queue,
        ' so the database is never touched for it.
        If _newAssignments.Contains(assignment) Then
            _newAssignments.Remove(assignment)
            Exit Sub
        End If

        ' Deletion is tracked by Id, and any pending update is discarded because the row will be
        ' removed anyway.
        _deletedAssignments.Add(assignment.Id)
        _changedAssignments.Remove(assignment)

    End Sub

    Public Sub MarkAsChanged(assignment As EmploymentMailServerAssignment) Implements IEmploymentMailServerAssignment.MarkAsChanged

        If assignment Is Nothing Then Exit Sub

        ' A pending insert already writes the object's current state, so it is not also queued as
        ' an update.
        If _newAssignments.Contains(assignment) Then
            Exit Sub
        End If

        If _changedAssignments.Contains(assignment) Then
            Exit Sub
        End If

        _changedAssignments.Add(assignment)

    End Sub

    Public Sub ClearChanges() Implements Models.Mails.IEmploymentMailServerAssignment.ClearChanges

        _newAssignments.Clear()
        _changedAssignments.Clear()
        _deletedAssignments.Clear()

    End Sub

    Public Sub SaveChanges() Implements IEmploymentMailServerAssignment.SaveChanges
        Using db As LiteDatabase = _dbFactory.Invoke
            SaveChanges(db)
            ' Clearing runs only if saving did not throw, so a failed save keeps the pending
            ' changes.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Writes into a caller-supplied open database, for example one shared with other repositories.
    ''' It leaves the pending sets intact, so the caller must call ClearChanges afterwards.
    ''' </summary>
    Public Sub SaveChanges(db As LiteDatabase)

        Dim assignments As LiteCollection(Of EmploymentMailServerAssignment)

        assignments = db.GetCollection(Of EmploymentMailServerAssignment)(dbTableName)

        If _changedAssignments.Count > 0 Then SaveChangedAssignments(assignments)
        If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(assignments)
        ' Inserts run after deletes, so a row removed by Id in this batch is gone before new rows
        ' are written.
        If _newAssignments.Count > 0 Then SaveNewAssignments(assignments)

    End Sub

    Private Sub SaveNewAssignments(assignments As LiteCollection(Of EmploymentMailServerAssignment))

        assignments.Insert(_newAssignments)

    End Sub

    Private Sub SaveChangedAssignments(assignments As LiteCollection(Of EmploymentMailServerAssignment))

        assignments.Update(_changedAssignments)

    End Sub

    Private Sub SaveDeletedAssignments(assignments As LiteCollection(Of EmploymentMailServerAssignment))

        assignments.DeleteMany(Function(s) _deletedAssignments.Contains(s.Id))

    End Sub


    Public Function GetServerAssignments(serverId As Guid) As IList(Of EmploymentMailServerAssignment) Implements IEmploymentMailServerAssignment.GetServerAssignments

        Using db As LiteDatabase = _dbFactory.Invoke
            Dim assignments As LiteCollection(Of EmploymentMailServerAssignment) = db.GetCollection(Of EmploymentMailServerAssignment)(dbTableName)
            ' ToList reads all matches while the database is still open, before End Using disposes
            ' it.
            GetServerAssignments = assignments _
                .Find(Function(s) s.ServerId = serverId) _
                .ToList
        End Using

    End Function

End Class
End Namespace
