' Keeps pending sprint inserts, updates and deletions in memory and writes them to the Entities
' data context in one pass. It also reads sprints as Sprint objects that carry joined names and
' task counts. Add, MarkAsChanged and Remove only edit three pending sets. SaveChanges opens a
' fresh context, applies updates, then deletions, then inserts, commits, and clears the sets. Each
' read method creates its own context, adds a filter to the shared GetSprints query, and loads the
' result before the context is disposed.
Imports Models.TaskManagement
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports HumanResourcesEnums


Namespace TaskManagement


    Partial Public Class SprintsRepository
        Implements ISprintsRepository


        ''' <summary>
        ''' Called once per save or read, so every operation works on its own context, which the
        ''' Using blocks dispose of.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        ''' <summary>
        ''' Sprints queued for insert. Membership in this set and the next one follows Sprint's own
        ''' equality.
        ''' </summary>
        Private _newSprints As New HashSet(Of Sprint)
        ''' <summary>
        ''' Sprints whose values overwrite existing rows. A sprint in _newSprints never enters this
        ''' set, because the insert already copies its current values.
        ''' </summary>
        Private _changedSprints As New HashSet(Of Sprint)
        ''' <summary>
        ''' Only IDs are needed to delete, and duplicate Remove calls collapse into one entry.
        ''' </summary>
        Private _deletedSprints As New HashSet(Of Guid)


        ''' <summary>
        ''' A missing factory fails here instead of at the first save or read.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub


        Public Sub Add(sprint As Sprint) Implements ISprintsRepository.Add
            If sprint IsNot Nothing AndAlso Not _newSprints.Contains(sprint) Then
                _newSprints.Add(sprint)
            End If
        End Sub


        ''' <summary>
        ''' A sprint that is still only queued for insert is simply dropped, so nothing reaches the
        ''' database. Any other sprint is queued for delete by ID, and any pending update for it is
        ''' discarded.
        ''' </summary>
        Public Sub Remove(sprint As Sprint) Implements ISprintsRepository.Remove
            If sprint IsNot Nothing Then
                If _newSprints.Contains(sprint) Then
                    _newSprints.Remove(sprint)
                Else
                    _deletedSprints.Add(sprint.SprintUID)
                    If _changedSprints.Contains(sprint) Then
                        _changedSprints.Remove(sprint)
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Null input, pending inserts and sprints that are already queued are ignored.
        ''' </summary>
        Public Sub MarkAsChanged(sprint As Sprint) Implements ISprintsRepository.MarkAsChanged
            If sprint IsNot Nothing AndAlso Not _newSprints.Contains(sprint) AndAlso Not _changedSprints.Contains(sprint) Then
                _changedSprints.Add(sprint)
            End If
        End Sub


        Public Sub ClearChanges() Implements ISprintsRepository.ClearChanges
            _newSprints.Clear()
            _changedSprints.Clear()
            _deletedSprints.Clear()
        End Sub


        ''' <summary>
        ''' The pending sets are cleared only after context.SaveChanges returns, so if the commit
        ''' throws, the queued changes stay in place and can be saved again.
        ''' </summary>
        Public Sub SaveChanges() Implements ISprintsRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub


        ''' <summary>
        ''' Queues the pending work on a caller's context without committing or clearing. The caller
        ''' must call context.SaveChanges and then ClearChanges. Updates run before deletions, which
        ''' run before inserts.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedSprints.Count > 0 Then SaveChangedSprints(context)
            If _deletedSprints.Count > 0 Then SaveDeletedSprints(context)
            If _newSprints.Count > 0 Then SaveNewSprints(context)
        End Sub


        Private Sub SaveChangedSprints(context As Entities)
            ' This ID list is composed into the next query, which fetches all affected rows in one
            ' round trip, keyed by ID.
            Dim sprintIds = (From sprint In _changedSprints Select sprint.SprintUID)
            Dim dbSprints = (From sprint In context.SprintsSet Where sprintIds.Contains(sprint.SprintUID)).ToDictionary(Function(s) s.SprintUID, Function(s) s)
            Dim dbSprint As Sprints = Nothing

            For Each sprint In _changedSprints
                ' A changed sprint with no matching row is skipped. Edits to the loaded rows are
                ' tracked by the context and written on commit. SprintUID itself is never copied.
                If dbSprints.TryGetValue(sprint.SprintUID, dbSprint) Then
                    With dbSprint
                        .Bezeichnung = sprint.Name
                        .Kürzel = sprint.ShortName
                        .SortId = sprint.SortId
                        .Start = sprint.StartDate
                        .Ende = sprint.EndDate
                        .BetriebUID = sprint.BusinessUID
                        .AbteilungUID = sprint.DepartmentUID
                        .Prio = sprint.Priority
                        .Farbe = sprint.Color
                        .StartGeplant = sprint.PlannedStart
                        .EndeGeplant = sprint.PlannedEnd
                        .SymbolUID = sprint.SymbolUID
                        .Status = sprint.State
                        .KategorieUID = sprint.CategoryUID
                        .GruppeUID = sprint.GroupUID
                    End With
                End If
            Next
        End Sub


        Private Sub SaveNewSprints(context As Entities)
            ' The Select is lazy and is enumerated by AddRange, so each pending Sprint becomes
            ' exactly one new row with the same SprintUID.
            Dim newSprints = _newSprints.Select(Function(x) New Sprints With {.AbteilungUID = x.DepartmentUID, .BetriebUID = x.BusinessUID, .Bezeichnung = x.Name, .Ende = x.EndDate, .EndeGeplant = x.PlannedEnd, .Farbe = x.Color, .Kürzel = x.ShortName, .Prio = x.Priority, .SortId = x.SortId, .SprintUID = x.SprintUID, .Start = x.StartDate, .StartGeplant = x.PlannedStart, .Status = x.State, .SymbolUID = x.SymbolUID, .KategorieUID = x.CategoryUID, .GruppeUID = x.GroupUID})
            context.SprintsSet.AddRange(newSprints)
        End Sub


        Private Sub SaveDeletedSprints(context As Entities)
            ' Participant rows of the deleted sprints are removed first. Their tasks are kept but
            ' detached from the sprint. Only then are the sprint rows removed, so no remaining
            ' participant or task row points at a removed sprint.
            context.SprintteilnehmerSet.RemoveRange(From s In context.SprintteilnehmerSet Where _deletedSprints.Contains(s.SprintUID))
            Dim sprintTaskIds = From s In context.TasksSet Where s.SprintUID.HasValue AndAlso _deletedSprints.Contains(s.SprintUID.Value)
            For Each sprintTaskId In sprintTaskIds
                sprintTaskId.SprintUID = Nothing
            Next
            context.SprintsSet.RemoveRange(From s In context.SprintsSet Where _deletedSprints.Contains(s.SprintUID))
        End Sub


        ''' <summary>
        ''' The sprints with the names of their business, department, category and group, their
        ''' symbol, and the count of their tasks and of those in a finished task state.
        ''' </summary>
        Private Function GetSprints(context As Entities) As IQueryable(Of Sprint)
            ' The finished-state IDs stay an unexecuted query. They are folded into the
            ' CompletedTasks count below, so counting happens in the database.
            Dim finishedStates = context.StatuswerteSet.Where(Function(s) s.Typ = SystemStatusTypen.AufgabenStatus AndAlso s.InternerWert = AufgabenStatusInternals.Fertig).Select(Function(s) s.StatusUID)
            ' Each DefaultIfEmpty makes its join a left join, so a sprint without a business,
            ' department, category, group or symbol still appears. Its missing names are null,
            ' CategoryColor becomes -1 and CategorySortId becomes 0.
            Return From x In context.SprintsSet
                   Group Join b In context.FST_BetriebeSet On x.BetriebUID Equals b.BetriebUID Into businesses = Group
                   From business In businesses.DefaultIfEmpty()
                   Group Join d In context.FST_AbteilungenSet On x.AbteilungUID Equals d.AbteilungUID Into departments = Group
                   From department In departments.DefaultIfEmpty()
                   Group Join c In context.KategorienSet On x.KategorieUID Equals c.KategorieUID Into categories = Group
                   From category In categories.DefaultIfEmpty()
                   Group Join g In context.GruppenSet On x.GruppeUID Equals g.GruppeUID Into groups = Group
                   From grp In groups.DefaultIfEmpty()
                   Group Join y In context.SymboleSet On x.SymbolUID Equals y.SymbolUID Into symbols = Group
                   From symbol In symbols.DefaultIfEmpty()
                   Let tasks = context.TasksSet.Where(Function(t) t.SprintUID = x.SprintUID)
                   Select New Sprint With {
                       .SprintUID = x.SprintUID, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .SortId = x.SortId, .Color = x.Farbe,
                       .State = x.Status, .Priority = x.Prio, .StartDate = x.Start, .EndDate = x.Ende, .PlannedStart = x.StartGeplant, .PlannedEnd = x.EndeGeplant,
                       .BusinessUID = x.BetriebUID, .BusinessName = business.Bezeichnung, .DepartmentUID = x.AbteilungUID, .DepartmentName = department.Bezeichnung,
                       .SymbolUID = x.SymbolUID, .Symbol = symbol.SymbolMittel,
                       .CategoryUID = x.KategorieUID, .CategoryName = category.Bezeichnung, .CategoryColor = If(category Is Nothing, -1, category.Farbe),
                       .CategorySortId = If(category Is Nothing, 0, category.SortId), .GroupUID = x.GruppeUID, .GroupName = grp.Bezeichnung,
                       .TotalTasks = tasks.Count(),
                       .CompletedTasks = tasks.Count(Function(t) t.StatusUID.HasValue AndAlso finishedStates.Contains(t.StatusUID.Value))}
        End Function

        Public Function GetEmploymentSprints(employmentId As Guid, day As Date) As IEnumerable(Of Sprint) Implements ISprintsRepository.GetEmploymentSprints
            Dim sprints As IEnumerable(Of Sprint)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                ' Distinct IDs of the sprints this employment takes part in, used as a subquery.
                Dim sprintIds = (From sprintMember In context.SprintteilnehmerSet Where sprintMember.BeschäftigungUID = employmentId Select sprintMember.SprintUID).Distinct()
                ' AndAlso binds tighter than OrElse. A member sprint is kept if its actual dates,
                ' or its planned dates where the actual ones are missing, enclose day, or if its
                ' State is not 40. For example, a sprint with no StartDate, a PlannedStart three
                ' days before day and an EndDate two days after it passes on dates. A sprint with
                ' neither start value never passes on dates.
                sprints = GetSprints(context).Where(Function(s As Sprint) sprintIds.Contains(s.SprintUID) _
                                                                          AndAlso (If(s.StartDate.HasValue, s.StartDate.Value <= day, If(s.PlannedStart.HasValue, s.PlannedStart.Value <= day, False)) _
                                                                          AndAlso If(s.EndDate.HasValue, s.EndDate.Value >= day, If(s.PlannedEnd.HasValue, s.PlannedEnd.Value >= day, False)) _
                                                                          OrElse CInt(s.State) <> 40)).ToList()
            End Using
            Return sprints
        End Function


        Public Function GetEmploymentSprints(employmentIds As IEnumerable(Of Guid), day As Date, states As IEnumerable(Of SprintStatuswerte)) As IEnumerable(Of Sprint) Implements ISprintsRepository.GetEmploymentSprints
            ' Empty or missing employment or state lists return an empty array without opening a
            ' context.
            If employmentIds Is Nothing OrElse employmentIds.Count() = 0 OrElse states Is Nothing OrElse states.Count() = 0 Then Return New Sprint() {}
            Dim sprints As IEnumerable(Of Sprint)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                Dim sprintIds = (From sprintMember In context.SprintteilnehmerSet Where employmentIds.Contains(sprintMember.BeschäftigungUID) Select sprintMember.SprintUID).Distinct()
                ' Same date and State rule as the single-employment overload, but a sprint must
                ' also belong to any of the given employments and have one of the given states.
                sprints = GetSprints(context).Where(Function(s As Sprint) sprintIds.Contains(s.SprintUID) AndAlso states.Contains(s.State) _
                                                                          AndAlso (If(s.StartDate.HasValue, s.StartDate.Value <= day, If(s.PlannedStart.HasValue, s.PlannedStart.Value <= day, False)) _
                                                                          AndAlso If(s.EndDate.HasValue, s.EndDate.Value >= day, If(s.PlannedEnd.HasValue, s.PlannedEnd.Value >= day, False)) _
                                                                          OrElse CInt(s.State) <> 40)).ToList()
            End Using
            Return sprints
        End Function


        Public Function GetSprints(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As IList(Of Sprint) Implements ISprintsRepository.GetSprints
            Dim sprints As IList(Of Sprint)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                ' A sprint with an empty business or department ID passes that test whatever the
                ' lists hold. For example, a sprint with business Guid.Empty and a department in
                ' departments is returned.
                sprints = GetSprints(context).Where(Function(sprint As Sprint) (sprint.BusinessUID = Guid.Empty OrElse businesses.Contains(sprint.BusinessUID)) AndAlso (sprint.DepartmentUID = Guid.Empty OrElse departments.Contains(sprint.DepartmentUID))).ToList()
            End Using

            Return sprints
        End Function


        Public Function GetSprint(sprintId As Guid) As Sprint Implements ISprintsRepository.GetSprint
            Dim sprint As Sprint
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                ' Returns Nothing when no sprint has this ID.
                sprint = GetSprints(context).FirstOrDefault(Function(s As Sprint) s.SprintUID = sprintId)
            End Using
            Return sprint
        End Function


        Public Function ParticpantCanAccessSprint(employmentId As Guid, sprintId As Guid) As Boolean Implements ISprintsRepository.ParticpantCanAccessSprint
            Dim hasAccess As Boolean
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                Dim sprintIds = From sprintMember In context.SprintteilnehmerSet Where sprintMember.BeschäftigungUID = employmentId Select New With {sprintMember.SprintUID, sprintMember.BeschäftigungUID}
                ' True only if the sprint exists and this employment has a participant row for it.
                hasAccess = GetSprints(context).Where(Function(sprint As Sprint) sprintIds.Where(Function(s) s.SprintUID = sprint.SprintUID).Count() > 0 AndAlso sprint.SprintUID = sprintId).Count() > 0
            End Using
            Return hasAccess
        End Function


    End Class


End Namespace
