Imports Lorvator.DataModels.HumanResources
Imports Models.Employments

Namespace Employments
    ''' <summary>
    ''' The roles an employment holds: its own assignments and the default assignments that fit it.
    ''' Only its own assignments are added and deleted; SaveChanges(context) stages them.
    ''' </summary>
    Public Class ListRoleAssignmentsRepository
        Implements IListRoleAssignmentsRepository

        ''' <summary>
        ''' A new context per read; SaveChanges instead works on the caller's context.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Ids of stored assignments that are marked for deletion. They stay hidden from
        ''' GetRoleAssignments until ClearChanges runs.
        ''' </summary>
        Private ReadOnly _deleted As New HashSet(Of Guid)
        ''' <summary>
        ''' Pending assignments with no row yet. GetRoleAssignments shows them for their employment,
        ''' and SaveChanges turns them into rows.
        ''' </summary>
        Private ReadOnly _new As New HashSet(Of ListRoleAssignment)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(assignment As ListRoleAssignment) Implements IListRoleAssignmentsRepository.Add
            If assignment IsNot Nothing Then _new.Add(assignment)
        End Sub

        Public Sub Delete(assignment As ListRoleAssignment) Implements IListRoleAssignmentsRepository.Delete
            ' An assignment only added here has no row yet.
            If assignment IsNot Nothing AndAlso Not _new.Remove(assignment) Then _deleted.Add(assignment.Id)
        End Sub

        ''' <summary>
        ''' Drops all pending work without touching the database. SaveChanges does not clear these
        ''' sets, so this must follow a successful save, or a second save stages the same rows
        ''' again.
        ''' </summary>
        Public Sub ClearChanges() Implements IListRoleAssignmentsRepository.ClearChanges
            _deleted.Clear()
            _new.Clear()
        End Sub

        ''' <summary>
        ''' Merges three sources in this order: stored own assignments, pending new ones for this
        ''' employment, then default assignments. Example: 3 stored rows, one marked deleted and one
        ''' with an unknown role, plus 1 pending and 2 defaults, give 1 + 1 + 2 = 4 entries.
        ''' </summary>
        Public Function GetRoleAssignments(employmentId As Guid) As IList(Of ListRoleAssignment) Implements IListRoleAssignmentsRepository.GetRoleAssignments
            Using context = _contextFactory.Invoke()
                ' All roles are loaded once and keyed by id, so each assignment's name and color
                ' come from memory. An assignment whose role id has no role row is dropped.
                Dim roles = context.FST_MitarbeiterrollenSet.Select(Function(r) New With {r.RolleUID, r.Bezeichnung, r.Farbe}).ToList().ToDictionary(Function(r) r.RolleUID)
                ' The filter runs after ToList, in memory, because it reads the local dictionary
                ' and the deletion set.
                Dim result = context.ADR_RollenSet.Where(Function(a) a.BeschäftigungUID = employmentId).ToList().
                    Where(Function(a) roles.ContainsKey(a.RolleUID) AndAlso Not _deleted.Contains(a.ZuweisungUID)).
                    Select(Function(a) New ListRoleAssignment With {.Id = a.ZuweisungUID, .EmploymentId = employmentId, .Source = RoleSources.EmploymentAssignment, .RoleId = a.RolleUID,
                                                                   .RoleColor = roles(a.RolleUID).Farbe, .RoleName = roles(a.RolleUID).Bezeichnung, .ValidFrom = a.GültigVon, .ValidUntil = a.GültigBis}).ToList()
                ' Pending assignments are added as they are, without the role check, and keep the
                ' name and color they were given.
                result.AddRange(_new.Where(Function(a) a.EmploymentId = employmentId))
                ' The default repository gets this open context, so its query runs on the same
                ' connection. Defaults carry no validity dates and are never staged by
                ' SaveChanges.
                For Each assignment In New DefaultRoleAssignmentsRepository(_contextFactory).GetEmploymentRoleAssignments(context, employmentId).Where(Function(d) roles.ContainsKey(d.RoleId))
                    result.Add(New ListRoleAssignment With {.Id = assignment.Id, .EmploymentId = employmentId, .Source = RoleSources.DefaultAssignment, .RoleId = assignment.RoleId,
                                                            .RoleColor = roles(assignment.RoleId).Farbe, .RoleName = roles(assignment.RoleId).Bezeichnung})
                Next
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Stages the deleted and the added own assignments on the context; the caller saves it.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            ' Removing needs the rows tracked, so they are loaded first. Ids with no row are
            ' ignored, and an empty set skips the query.
            Dim deleted = _deleted.ToList()
            If deleted.Count > 0 Then context.ADR_RollenSet.RemoveRange(context.ADR_RollenSet.Where(Function(a) deleted.Contains(a.ZuweisungUID)).ToList())
            ' Each pending assignment's Id becomes the row key, so it must be new and unused.
            context.ADR_RollenSet.AddRange(_new.Select(Function(a) New ADR_Rollen With {.ZuweisungUID = a.Id, .BeschäftigungUID = a.EmploymentId, .RolleUID = a.RoleId, .GültigVon = a.ValidFrom, .GültigBis = a.ValidUntil}))
        End Sub
    End Class
End Namespace
