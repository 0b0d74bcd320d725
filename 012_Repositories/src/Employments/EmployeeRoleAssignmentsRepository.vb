' Buffers additions, edits and deletions of employee role assignments in memory and writes them to
' the database only when SaveChanges is called. Reads join assignment rows to role rows and merge
' in the pending in-memory items, so callers see edits that are not yet committed. Every read and
' the parameterless save create their own short-lived context from the factory. A save applies
' edits, then deletions, then inserts in one context, commits them together and only afterwards
' discards the pending state.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Employments
Imports Models.Repositories

Namespace Employments

  Public Class EmployeeRoleAssignmentsRepository
    Implements IGenericRepository(Of EmployeeRoleAssignment)

    Private ReadOnly _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Membership in these sets follows EmployeeRoleAssignment's equality, while deletions are
    ''' keyed by id alone because a removed row needs nothing but its key.
    ''' </summary>
    Private ReadOnly _changedAssignments, _newAssignments As New HashSet(Of EmployeeRoleAssignment)

    Private ReadOnly _deletedAssignments As New HashSet(Of Guid)

    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If

      _contextFactory = contextFactory
    End Sub

    Public Sub Add(item As EmployeeRoleAssignment) Implements IGenericRepository(Of EmployeeRoleAssignment).Add
      If item Is Nothing Then Return
      If _newAssignments.Contains(item) Then Return

      _newAssignments.Add(item)
    End Sub

    ''' <summary>
    ''' An item that was only added is dropped from the pending inserts, so no row is ever written
    ''' for it; otherwise its id is queued. Either way it leaves the pending edits, so no update is
    ''' applied to a row being deleted.
    ''' </summary>
    Public Sub Delete(item As EmployeeRoleAssignment) Implements IGenericRepository(Of EmployeeRoleAssignment).Delete
      If item Is Nothing Then Return
      If _deletedAssignments.Contains(item.AssignmentUID) Then Return

      If _newAssignments.Contains(item) Then
        _newAssignments.Remove(item)
      Else
        _deletedAssignments.Add(item.AssignmentUID)
      End If

      _changedAssignments.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As EmployeeRoleAssignment) Implements IGenericRepository(Of EmployeeRoleAssignment).MarkAsChanged
      If item Is Nothing Then Return
      If _changedAssignments.Contains(item) Then Return

      _changedAssignments.Add(item)
    End Sub

    ''' <summary>
    ''' Pending edits win over pending inserts, which win over the database; an id queued for
    ''' deletion returns Nothing without touching the database.
    ''' </summary>
    Public Function GetItem(id As Guid) As EmployeeRoleAssignment Implements IGenericRepository(Of EmployeeRoleAssignment).GetItem
      Dim assignment = _changedAssignments.FirstOrDefault(Function(x) x.AssignmentUID = id)

      If assignment Is Nothing Then
        assignment = _newAssignments.FirstOrDefault(Function(x) x.AssignmentUID = id)
      End If

      If assignment Is Nothing AndAlso Not _deletedAssignments.Contains(id) Then
        Using context = _contextFactory.Invoke()
          assignment = GetAssignments(context).FirstOrDefault(Function(x) x.AssignmentUID = id)
        End Using
      End If

      Return assignment
    End Function

    Public Function GetItems(query As IQuery(Of EmployeeRoleAssignment)) As IEnumerable(Of EmployeeRoleAssignment) Implements IGenericRepository(Of EmployeeRoleAssignment).GetItems
      If query Is Nothing Then
        Throw New ArgumentNullException(NameOf(query))
      End If

      Using context = _contextFactory.Invoke()
        ' Ids of edited items are excluded along with deleted ones, so the database copy of an
        ' edited row is replaced by its in-memory version instead of appearing twice.
        Dim deletedAssignments = _changedAssignments.Select(Function(x) x.AssignmentUID).Union(_deletedAssignments)
        Dim queryResults = GetAssignments(context) _
                          .Where(Function(x) Not deletedAssignments.Contains(x.AssignmentUID)) _
                          .Where(query.AsExpression()) _
                          .ToList()
        ' The same filter expression runs over the in-memory items through AsQueryable. Example:
        ' one database row edited in memory plus one new item, both matching, gives the unedited
        ' rows, then the edited and the new item, each exactly once.
        Dim changedAssignments = _changedAssignments.Union(_newAssignments).AsQueryable() _
                                                    .Where(query.AsExpression())

        queryResults.AddRange(changedAssignments)

        Return queryResults
      End Using
    End Function

    ''' <summary>
    ''' The inner join drops any assignment whose RolleUID has no matching role row, so such
    ''' assignments are never returned.
    ''' </summary>
    Private Function GetAssignments(context As Entities) As IQueryable(Of EmployeeRoleAssignment)
      Return context.ADR_RollenSet.Join(context.FST_MitarbeiterrollenSet,
                                        Function(assignment) assignment.RolleUID,
                                        Function(role) role.RolleUID,
                                        Function(assignment, role) New EmployeeRoleAssignment() With {
                                          .AssignmentUID = assignment.ZuweisungUID,
                                          .EmploymentUID = assignment.BeschäftigungUID,
                                          .RoleColor = role.Farbe,
                                          .RoleName = role.Bezeichnung,
                                          .RoleSortId = role.SortId,
                                          .RoleUID = assignment.RolleUID,
                                          .ValidFrom = assignment.GültigVon,
                                          .ValidTo = assignment.GültigBis})
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of EmployeeRoleAssignment).ClearChanges
      _changedAssignments.Clear()
      _deletedAssignments.Clear()
      _newAssignments.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of EmployeeRoleAssignment).SaveChanges
      ' With nothing pending, no context or connection is opened.
      If _changedAssignments.Count = 0 AndAlso _deletedAssignments.Count = 0 AndAlso _newAssignments.Count = 0 Then Return

      Using context = _contextFactory.Invoke()
        ' Opening the connection explicitly keeps it open for the whole context, so the lookups
        ' and the commit share one connection.
        context.Database.Connection.Open()

        SaveChanges(context)

        context.SaveChanges()

        ' Pending state is cleared only after the commit succeeds; if it throws, the changes stay
        ' queued for another attempt.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Neither commits nor clears: the caller must call context.SaveChanges and then ClearChanges,
    ''' which lets these writes join other work in one commit.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedAssignments.Count > 0 Then
        SaveChangedAssignments(context)
      End If

      If _deletedAssignments.Count > 0 Then
        SaveDeletedAssignments(context)
      End If

      If _newAssignments.Count > 0 Then
        SaveNewAssignments(context)
      End If
    End Sub

    Private Sub SaveChangedAssignments(context As Entities)
      Dim changedAssignmentIds = _changedAssignments.Select(Function(x) x.AssignmentUID)
      ' All edited rows are loaded in one query keyed by id; an edited item whose row no longer
      ' exists is skipped without error.
      Dim changedAssignments = context.ADR_RollenSet.Where(Function(x) changedAssignmentIds.Contains(x.ZuweisungUID)) _
                                                    .ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
      Dim assignment As ADR_Rollen = Nothing

      For Each changedAssignment In _changedAssignments
        If changedAssignments.TryGetValue(changedAssignment.AssignmentUID, assignment) Then
          assignment.BeschäftigungUID = changedAssignment.EmploymentUID
          assignment.GültigBis = changedAssignment.ValidTo
          assignment.GültigVon = changedAssignment.ValidFrom
          assignment.RolleUID = changedAssignment.RoleUID
        End If
      Next
    End Sub

    Private Sub SaveDeletedAssignments(context As Entities)
      ' The rows are loaded first because RemoveRange only marks entities the context is tracking.
      Dim assignments = context.ADR_RollenSet.Where(Function(x) _deletedAssignments.Contains(x.ZuweisungUID)).ToList()

      context.ADR_RollenSet.RemoveRange(assignments)
    End Sub

    Private Sub SaveNewAssignments(context As Entities)
      ' The projection is lazy and is enumerated by AddRange, so every pending item becomes a new
      ' row with the id it was given in memory.
      Dim assignments = _newAssignments.Select(Function(x) New ADR_Rollen() With {
                                                 .BeschäftigungUID = x.EmploymentUID,
                                                 .GültigBis = x.ValidTo,
                                                 .GültigVon = x.ValidFrom,
                                                 .RolleUID = x.RoleUID,
                                                 .ZuweisungUID = x.AssignmentUID})

      context.ADR_RollenSet.AddRange(assignments)
    End Sub

  End Class

End Namespace
