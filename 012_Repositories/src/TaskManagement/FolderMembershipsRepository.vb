' Keeps pending inserts, updates and deletes of task-folder memberships for employments and teams
' in memory and writes them to an Entity Framework context in one batch. Add, Delete and
' MarkAsChanged only move memberships between six pending sets, and nothing reaches the database
' until SaveChanges. SaveChanges applies updates, then deletes, then inserts, and clears the sets
' once the context has committed. The Get methods read rows from a context made by the factory and
' drop rows that are pending as changed or deleted. They fill those rows with employment or team
' details and append the matching pending changed and new memberships, so callers see their
' unsaved edits.
Imports System.Linq.Expressions
Imports Models.TaskManagement
Imports ServiceLayer.DBServices
Imports Lorvator.DataModels.HumanResources

Namespace TaskManagement
    Partial Public Class FolderMembershipsRepository
        Implements ITaskFoldersMembersRepository

        ''' <summary>
        ''' Invoked once per save or read; each context it returns is disposed when that call ends.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Pending work is tracked per kind, employment or team. The new and changed sets hold the
        ''' membership objects themselves and rely on the sets' equality to avoid duplicates.
        ''' </summary>
        Private _newEmploymentMemberships As New HashSet(Of TaskFolderEmploymentMembership)
        Private _newTeamMemberships As New HashSet(Of TaskFolderTeamMembership)
        Private _changedEmploymentMemberships As New HashSet(Of TaskFolderEmploymentMembership)
        Private _changedTeamMemberships As New HashSet(Of TaskFolderTeamMembership)
        ''' <summary>
        ''' Deletions keep only the MembershipId, because the database rows are matched by key
        ''' alone.
        ''' </summary>
        Private _deletedEmploymentMemberships As New HashSet(Of Guid)
        Private _deletedTeamMemberships As New HashSet(Of Guid)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Null and already-queued memberships are ignored, so calling Add twice inserts the
        ''' membership once.
        ''' </summary>
        Public Sub Add(membership As TaskFolderEmploymentMembership) Implements ITaskFoldersMembersRepository.Add
            If membership IsNot Nothing AndAlso Not _newEmploymentMemberships.Contains(membership) Then _newEmploymentMemberships.Add(membership)
        End Sub

        Public Sub Add(membership As TaskFolderTeamMembership) Implements ITaskFoldersMembersRepository.Add
            If membership IsNot Nothing AndAlso Not _newTeamMemberships.Contains(membership) Then _newTeamMemberships.Add(membership)
        End Sub

        Public Sub Delete(membership As TaskFolderEmploymentMembership) Implements ITaskFoldersMembersRepository.Delete
            ' A membership that was only queued as new is simply unqueued, since the database has
            ' no row for it. Otherwise its id is queued for deletion, and any pending update is
            ' dropped so that no update is written for a row being removed.
            If membership IsNot Nothing AndAlso Not _newEmploymentMemberships.Remove(membership) Then
                _deletedEmploymentMemberships.Add(membership.MembershipId)
                _changedEmploymentMemberships.Remove(membership)
            End If
        End Sub

        Public Sub Delete(membership As TaskFolderTeamMembership) Implements ITaskFoldersMembersRepository.Delete
            If membership IsNot Nothing AndAlso Not _newTeamMemberships.Remove(membership) Then
                _deletedTeamMemberships.Add(membership.MembershipId)
                _changedTeamMemberships.Remove(membership)
            End If
        End Sub

        Public Sub MarkAsChanged(membership As TaskFolderEmploymentMembership) Implements ITaskFoldersMembersRepository.MarkAsChanged
            ' New memberships are skipped because the insert already writes their current values.
            ' Marking one changed as well would also hide it from the database half of a read and
            ' list it twice from the cache.
            If membership IsNot Nothing AndAlso Not _changedEmploymentMemberships.Contains(membership) AndAlso Not _newEmploymentMemberships.Contains(membership) Then
                _changedEmploymentMemberships.Add(membership)
            End If
        End Sub

        Public Sub MarkAsChanged(membership As TaskFolderTeamMembership) Implements ITaskFoldersMembersRepository.MarkAsChanged
            If membership IsNot Nothing AndAlso Not _changedTeamMemberships.Contains(membership) AndAlso Not _newTeamMemberships.Contains(membership) Then
                _changedTeamMemberships.Add(membership)
            End If
        End Sub

        ''' <summary>
        ''' Discards all pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements ITaskFoldersMembersRepository.ClearChanges
            _newEmploymentMemberships.Clear()
            _newTeamMemberships.Clear()
            _changedEmploymentMemberships.Clear()
            _changedTeamMemberships.Clear()
            _deletedEmploymentMemberships.Clear()
            _deletedTeamMemberships.Clear()
        End Sub

        ''' <summary>
        ''' Commits all pending work in one context. If context.SaveChanges throws, ClearChanges is
        ''' not reached, so the pending sets stay intact for another attempt.
        ''' </summary>
        Public Sub SaveChanges() Implements ITaskFoldersMembersRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                ' The connection is opened by hand so that every query and the final commit run on
                ' the same open connection rather than one opened per command.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work on a caller's context without committing it or clearing the
        ''' sets. After calling this, the caller must call context.SaveChanges and then ClearChanges
        ''' itself.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            ' Updates run first, because they load and modify tracked rows; deletes and inserts
            ' follow. Ids queued for deletion are never in the changed sets, since Delete removes
            ' them from there.
            SaveChangedEmploymentMemberships(context)
            SaveChangedTeamMemberships(context)
            SaveDeletedEmploymentMemberships(context)
            SaveDeletedTeamMemberships(context)
            SaveNewEmploymentMemberships(context)
            SaveNewTeamMemberships(context)
        End Sub

        Private Sub SaveNewEmploymentMemberships(context As Entities)
            context.ProjektMitgliederSet.AddRange(_newEmploymentMemberships.Select(
                Function(membership)
                    ' The id is written back onto the in-memory membership, so after the save the
                    ' caller's object carries the key of the inserted row.
                    If membership.MembershipId = Guid.Empty Then membership.MembershipId = Guid.NewGuid()
                    Return New ProjektMitglieder With {
                        .BeschäftigungUID = membership.EmploymentId,
                        .Ende = membership.ValidUntil,
                        .Funktion = membership.Function,
                        .ProjektMitgliedUID = membership.MembershipId,
                        .ProjektUID = membership.ProjectId,
                        .Start = membership.ValidFrom
                    }
                End Function))
        End Sub

        Private Sub SaveNewTeamMemberships(context As Entities)
            context.ProjektTeamsSet.AddRange(_newTeamMemberships.Select(
                Function(membership)
                    If membership.MembershipId = Guid.Empty Then membership.MembershipId = Guid.NewGuid()
                    Return New ProjektTeams With {
                        .Ende = membership.ValidUntil,
                        .Funktion = membership.Function,
                        .ProjektTeamUID = membership.MembershipId,
                        .ProjektUID = membership.ProjectId,
                        .Start = membership.ValidFrom,
                        .TeamUID = membership.TeamId
                    }
                End Function))
        End Sub

        Private Sub SaveChangedEmploymentMemberships(context As Entities)
            ' The ids become an IN list in the query, so all changed rows load in one round trip
            ' and are keyed by their id.
            Dim ids = _changedEmploymentMemberships.Select(Function(s) s.MembershipId)
            Dim dict = context.ProjektMitgliederSet.Where(Function(s) ids.Contains(s.ProjektMitgliedUID)).ToDictionary(Function(s) s.ProjektMitgliedUID, Function(s) s)

            Dim data As ProjektMitglieder = Nothing

            For Each membership In _changedEmploymentMemberships
                ' Changed memberships whose row no longer exists are skipped silently. Only the
                ' dates and the function are copied, so the project and the employment of an
                ' existing row never change.
                If dict.TryGetValue(membership.MembershipId, data) Then
                    With data
                        .Ende = membership.ValidUntil
                        .Start = membership.ValidFrom
                        .Funktion = membership.Function
                    End With
                End If
            Next

        End Sub

        Private Sub SaveChangedTeamMemberships(context As Entities)
            Dim ids = _changedTeamMemberships.Select(Function(s) s.MembershipId)
            ' Same single-query load as for employment rows, keyed by team membership id.
            Dim dict = context.ProjektTeamsSet.Where(Function(s) ids.Contains(s.ProjektTeamUID)).ToDictionary(Function(s) s.ProjektTeamUID, Function(s) s)

            Dim data As ProjektTeams = Nothing

            For Each membership In _changedTeamMemberships
                If dict.TryGetValue(membership.MembershipId, data) Then
                    With data
                        .Ende = membership.ValidUntil
                        .Funktion = membership.Function
                        .Start = membership.ValidFrom
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedEmploymentMemberships(context As Entities)
            ' Loads the rows whose ids are queued and marks them removed; an id with no matching
            ' row removes nothing.
            context.ProjektMitgliederSet.RemoveRange(context.ProjektMitgliederSet.Where(Function(s) _deletedEmploymentMemberships.Contains(s.ProjektMitgliedUID)))
        End Sub

        Private Sub SaveDeletedTeamMemberships(context As Entities)
            ' Same removal for team rows; it is written when the context commits.
            context.ProjektTeamsSet.RemoveRange(context.ProjektTeamsSet.Where(Function(s) _deletedTeamMemberships.Contains(s.ProjektTeamUID)))
        End Sub

        Public Function GetEmploymentMemberships(projectId As Guid) As IList(Of TaskFolderEmploymentMembership) Implements ITaskFoldersMembersRepository.GetEmploymentMemberships
            ' ToList runs inside the Using, so the result is fully read before the context is
            ' disposed.
            Using context = _contextFactory.Invoke.SetAsReadOnly
                Return GetEmploymentsMembershipsWithCache(context, Function(s) s.ProjectId = projectId).ToList
            End Using
        End Function

        Private Function GetEmploymentsMembershipsWithCache(context As Entities, expression As Expression(Of Func(Of TaskFolderEmploymentMembership, Boolean))) As IEnumerable(Of TaskFolderEmploymentMembership)
            ' Rows with these ids are dropped from the database read, because the cache holds
            ' their newer state or they are about to be deleted.
            Dim ids = _changedEmploymentMemberships.Select(Function(s) s.MembershipId).Union(_deletedEmploymentMemberships)

            ' The id exclusion and the caller's filter both run in the database query, and ToList
            ' materialises the rows here.
            Dim result = GetEmploymentMemberships(context).Where(Function(s) Not ids.Contains(s.MembershipId)).Where(expression).ToList

            ' Only the database rows are enriched; cached memberships are appended afterwards as
            ' they are.
            FillEmploymentMembershipData(context, result)
            ' AsQueryable lets the same expression tree filter the in-memory sets. For example,
            ' with one changed and two new memberships of which two belong to the project, those
            ' two are appended after the database rows.
            Dim cached = _changedEmploymentMemberships.Union(_newEmploymentMemberships).AsQueryable.Where(expression).ToList

            result.AddRange(cached)

            Return result
        End Function

        ''' <summary>
        ''' Returns an unexecuted query, so the filters added by the caller are translated to SQL
        ''' along with the projection.
        ''' </summary>
        Private Function GetEmploymentMemberships(context As Entities) As IQueryable(Of TaskFolderEmploymentMembership)
            Return context.ProjektMitgliederSet.Select(
                    Function(membership) New TaskFolderEmploymentMembership With {
                        .EmploymentId = membership.BeschäftigungUID,
                        .Function = membership.Funktion,
                        .MembershipId = membership.ProjektMitgliedUID,
                        .ProjectId = membership.ProjektUID,
                        .ValidFrom = membership.Start,
                        .ValidUntil = membership.Ende
                   })
        End Function

        Public Function GetTeamMemberships(projectId As Guid) As IList(Of TaskFolderTeamMembership) Implements ITaskFoldersMembersRepository.GetTeamMemberships
            Using context = _contextFactory.Invoke.SetAsReadOnly
                Return GetTeamMembershipsWithCache(context, Function(s) s.ProjectId = projectId).ToList
            End Using
        End Function

        Private Function GetTeamMembershipsWithCache(context As Entities, expression As Expression(Of Func(Of TaskFolderTeamMembership, Boolean))) As IEnumerable(Of TaskFolderTeamMembership)
            ' Same merge as for employments: exclude pending ids, filter in the database, enrich,
            ' then append matching cached team memberships.
            Dim ids = _changedTeamMemberships.Select(Function(s) s.MembershipId).Union(_deletedTeamMemberships)
            Dim result = GetTeamMemberships(context).Where(Function(s) Not ids.Contains(s.MembershipId)).Where(expression).ToList
            FillTeamMembershipData(context, result)
            Dim cached = _changedTeamMemberships.Union(_newTeamMemberships).AsQueryable.Where(expression).ToList
            result.AddRange(cached)
            Return result
        End Function

        Private Function GetTeamMemberships(context As Entities) As IQueryable(Of TaskFolderTeamMembership)
            ' Projection query without execution; callers add their filters before it runs.
            Return context.ProjektTeamsSet.Select(
                    Function(membership) New TaskFolderTeamMembership With {
                        .Function = membership.Funktion,
                        .MembershipId = membership.ProjektTeamUID,
                        .ProjectId = membership.ProjektUID,
                        .TeamId = membership.TeamUID,
                        .ValidFrom = membership.Start,
                        .ValidUntil = membership.Ende
                    })
        End Function

        ''' <summary>
        ''' Copies the employee's name and the employment's home business and department onto the
        ''' memberships; employments not found leave them unchanged.
        ''' </summary>
        Private Sub FillEmploymentMembershipData(context As Entities, memberships As IEnumerable(Of TaskFolderEmploymentMembership))
            ' Distinct keeps the IN list short when several memberships share an employment.
            Dim ids = memberships.Select(Function(s) s.EmploymentId).Distinct
            ' A null home business or department yields null shortnames through the query's joins.
            ' The If maps a missing business or department to a colour of -1 instead of reading
            ' its colour.
            Dim dict = context.ADR_BeschäftigungenSet.Where(Function(e) ids.Contains(e.BeschäftigungUID)).Select(Function(e) New EmploymentData With {
                .EmploymentId = e.BeschäftigungUID,
                .Name = e.ADR.Rufname,
                .BusinessId = e.StammbetriebUID,
                .BusinessShortname = e.FST_BetriebeStamm.Kürzel,
                .BusinessColor = If(e.FST_BetriebeStamm Is Nothing, -1, e.FST_BetriebeStamm.Farbe),
                .DepartmentId = e.StammabteilungUID,
                .DepartmentShortname = e.FST_AbteilungenStamm.Kürzel,
                .DepartmentColor = If(e.FST_AbteilungenStamm Is Nothing, -1, e.FST_AbteilungenStamm.Farbe)
            }).ToDictionary(Function(s) s.EmploymentId, Function(s) s)

            Dim data As EmploymentData = Nothing
            For Each membership In memberships
                ' Memberships whose employment is not found keep the values they already hold.
                If dict.TryGetValue(membership.EmploymentId, data) Then
                    membership.EmploymentName = data.Name
                    membership.BusinessId = data.BusinessId
                    membership.BusinessShortname = data.BusinessShortname
                    membership.BusinessColor = data.BusinessColor
                    membership.DepartmentId = data.DepartmentId
                    membership.DepartmentShortname = data.DepartmentShortname
                    membership.DepartmentColor = data.DepartmentColor
                End If
            Next
        End Sub

        Private Sub FillTeamMembershipData(context As Entities, memberships As IEnumerable(Of TaskFolderTeamMembership))
            ' One query loads the names and colours of all distinct teams the memberships refer
            ' to.
            Dim ids = memberships.Select(Function(s) s.TeamId).Distinct
            Dim dict = context.FST_TeamsSet.Where(Function(team) ids.Contains(team.TeamUID)).Select(Function(team) New TeamData With {
                .TeamId = team.TeamUID,
                .Color = team.Farbe,
                .Name = team.Bezeichnung
            }).ToDictionary(Function(s) s.TeamId, Function(s) s)

            Dim data As TeamData = Nothing

            For Each membership In memberships
                ' A team that is not found leaves the membership's name and colour as they are.
                If dict.TryGetValue(membership.TeamId, data) Then
                    membership.TeamName = data.Name
                    membership.TeamColor = data.Color
                End If
            Next
        End Sub

        ''' <summary>
        ''' Holds one projected employment row so the query fetches only the columns the fill step
        ''' copies.
        ''' </summary>
        Private Class EmploymentData
            Public Property EmploymentId As Guid
            Public Property Name As String
            Public Property BusinessId As Guid
            Public Property BusinessShortname As String
            Public Property BusinessColor As Integer
            Public Property DepartmentId As Guid
            Public Property DepartmentShortname As String
            Public Property DepartmentColor As Integer
        End Class

        ''' <summary>
        ''' Holds one projected team row, keyed by TeamId in the lookup dictionary.
        ''' </summary>
        Private Class TeamData
            Public Property TeamId As Guid
            Public Property Name As String
            Public Property Color As Integer
        End Class

    End Class
End Namespace
