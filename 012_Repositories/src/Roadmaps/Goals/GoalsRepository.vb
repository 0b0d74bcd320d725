' Keeps an in-memory unit of work for roadmap goals and their roadmap assignments. Add,
' MarkAsChanged, Delete, AddAssignment and DeleteAssignment only record pending work in sets, and
' nothing reaches the database until SaveChanges runs. Reads open their own context and query the
' TaskGoalsSet and GoalzuweisungenSet tables, drop rows whose Ids are pending or deleted, and
' union in the pending objects so callers see their unsaved edits. Loaded rows are then given
' parent, type, state, symbol, category, group, project and roadmap display data, with one lookup
' call per kind of reference. Saving stages updates, deletes, inserts, assignment deletes and
' assignment inserts in that order, then clears every pending set.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Roadmaps.Goals
Imports Repositories.Common.CategoriesRepository
Imports Repositories.Common.GroupsRepository
Imports Repositories.Common.StatesRepository
Imports Repositories.Common.SymbolsRepository
Imports Repositories.Common.TypesRepository
Imports Repositories.CustomerManagement.CustomerProjectsRepository

Namespace Roadmaps.Goals
    <RepositoryComponent>
    Public Class GoalsRepository
        Implements IGoalsRepository
        Implements IDataComponent

        ''' <summary>
        ''' Each public read and the parameterless SaveChanges invoke the factory for a fresh
        ''' context and dispose it afterwards, so no context is held between calls. A Nothing
        ''' factory is rejected here rather than failing on the first call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

#Region "Goals"
        ''' <summary>
        ''' The delegate used to create the database context.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Goals created since the last save. SaveNew inserts them, and while they are pending they
        ''' take the place of database rows with the same Id in the reads.
        ''' </summary>
        Private ReadOnly _new As New HashSet(Of Goal)
        ''' <summary>
        ''' Existing goals whose current values SaveChanged copies onto their database records.
        ''' MarkAsChanged does not add a goal that is already in _new.
        ''' </summary>
        Private ReadOnly _changed As New HashSet(Of Goal)
        ''' <summary>
        ''' Ids of goals queued for deletion. The reads drop database rows with these Ids even
        ''' before saving.
        ''' </summary>
        Private ReadOnly _deleted As New HashSet(Of Guid)

        ''' <summary>
        ''' Nothing and goals that are already pending are ignored, so calling this twice queues one
        ''' insert.
        ''' </summary>
        Public Sub Add(goal As Goal) Implements IGoalsRepository.Add
            If goal IsNot Nothing AndAlso Not _new.Contains(goal) Then _new.Add(goal)
        End Sub

        ''' <summary>
        ''' Goals already pending as new are skipped because SaveNew writes their current values
        ''' anyway. Repeated calls record one update.
        ''' </summary>
        Public Sub MarkAsChanged(goal As Goal) Implements IGoalsRepository.MarkAsChanged
            If goal IsNot Nothing AndAlso Not _new.Contains(goal) AndAlso Not _changed.Contains(goal) Then _changed.Add(goal)
        End Sub

        ''' <summary>
        ''' If Remove returns True, the goal was only pending as new, so cancelling the insert is
        ''' enough and nothing is sent to the database. Otherwise its Id is queued for deletion and
        ''' any pending update is dropped, so SaveChanged never edits a record that SaveDeleted
        ''' removes.
        ''' </summary>
        Public Sub Delete(goal As Goal) Implements IGoalsRepository.Delete
            If goal IsNot Nothing AndAlso Not _new.Remove(goal) Then
                _deleted.Add(goal.Id)
                _changed.Remove(goal)
            End If
        End Sub

        ''' <summary>
        ''' Commits all pending work in one context. The overload below stages the changes,
        ''' context.SaveChanges writes them, and only then are the pending sets cleared. If staging
        ''' or writing throws, the pending work is kept and a later call can retry it.
        ''' </summary>
        Public Sub SaveChanges() Implements IGoalsRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' The connection is opened explicitly so the staging queries and the final save
                ' share one open connection for the lifetime of this context.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Discards pending goal and assignment work without writing anything. SaveChanges calls it
        ''' only after a successful write.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
            _newAssignments.Clear()
            _deletedAssignments.Clear()
        End Sub

        ''' <summary>
        ''' Stages pending work on a context the caller owns. It neither calls context.SaveChanges
        ''' nor clears the sets, so the caller decides when to commit. The order is updates, goal
        ''' deletes (with their assignments and references), goal inserts, assignment deletes, then
        ''' assignment inserts. Each step runs only when its set is non-empty.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)
            If _new.Count > 0 Then SaveNew(context)
            If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(context)
            If _newAssignments.Count > 0 Then SaveNewAssignments(context)
        End Sub

        ''' <summary>
        ''' Maps each pending Goal onto a new TaskGoals entity field by field. SaveChanged and the
        ''' projection in the private GetGoals use the same field pairs, so a new column must be
        ''' added in all three places.
        ''' </summary>
        Private Sub SaveNew(context As Entities)
            context.TaskGoalsSet.AddRange(_new.Select(
                Function(goal) New TaskGoals With {.Bezeichnung = goal.Name,
                                                   .Ende = goal.Until,
                                                   .Farbe = goal.Color,
                                                   .GoalUID = goal.Id,
                                                   .GruppeUID = goal.GroupId,
                                                   .KategorieUID = goal.CategoryId,
                                                   .Kürzel = goal.Shortname,
                                                   .Notiz = goal.Note,
                                                   .ParentUID = goal.ParentId,
                                                   .PlanAufwand = goal.PlannedEffort,
                                                   .PlanAufwandIntervall = goal.PlannedEffortInterval,
                                                   .PlanEnde = goal.PlannedUntil,
                                                   .PlanStart = goal.PlannedFrom,
                                                   .Prio = goal.Priority,
                                                   .ProjektUID = goal.ProjectId,
                                                   .RootUID = goal.RootId,
                                                   .SortId = goal.SortId,
                                                   .Start = goal.From,
                                                   .StatusUID = goal.StateId,
                                                   .Step = goal.Step,
                                                   .SymbolUID = goal.SymbolId,
                                                   .TypUID = goal.TypeId}))
        End Sub

        ''' <summary>
        ''' Loads the records of all changed goals with one query and keys them by GoalUID, then
        ''' overwrites every mapped column with the goal's current values. A changed goal whose
        ''' record no longer exists is skipped without error; it is not reinserted.
        ''' </summary>
        Private Sub SaveChanged(context As Entities)
            ' Inside this With block, .Contains refers to this sequence of changed Ids, which the
            ' query on the next line uses as its filter on GoalUID.
            With _changed.Select(Function(s) s.Id)
                Dim records = context.TaskGoalsSet.Where(Function(s) .Contains(s.GoalUID)).ToDictionary(Function(s) s.GoalUID, Function(s) s)
                Dim record As TaskGoals = Nothing
                For Each goal In _changed
                    If records.TryGetValue(goal.Id, record) Then
                        With record
                            .Bezeichnung = goal.Name
                            .Ende = goal.Until
                            .Farbe = goal.Color
                            .GoalUID = goal.Id
                            .GruppeUID = goal.GroupId
                            .KategorieUID = goal.CategoryId
                            .Kürzel = goal.Shortname
                            .Notiz = goal.Note
                            .ParentUID = goal.ParentId
                            .PlanAufwand = goal.PlannedEffort
                            .PlanAufwandIntervall = goal.PlannedEffortInterval
                            .PlanEnde = goal.PlannedUntil
                            .PlanStart = goal.PlannedFrom
                            .Prio = goal.Priority
                            .ProjektUID = goal.ProjectId
                            .RootUID = goal.RootId
                            .SortId = goal.SortId
                            .Start = goal.From
                            .StatusUID = goal.StateId
                            .Step = goal.Step
                            .SymbolUID = goal.SymbolId
                            .TypUID = goal.TypeId
                        End With
                    End If
                Next
            End With
        End Sub

        ''' <summary>
        ''' Removes deleted goals without leaving references to them. Their assignment rows go
        ''' first. Surviving goals that point at a deleted goal as parent or root are then detached,
        ''' and the goal rows are removed last.
        ''' </summary>
        Private Sub SaveDeleted(context As Entities)
            context.GoalzuweisungenSet.RemoveRange(context.GoalzuweisungenSet.Where(Function(s) _deleted.Contains(s.GoalUID)))
            ' Example: child C has ParentUID = P and RootUID = P, and P is deleted, so both become
            ' Nothing and C becomes a top-level goal. If C's RootUID is some other goal R, only
            ' its parent link is cleared.
            For Each goal In context.TaskGoalsSet.Where(Function(s) s.ParentUID IsNot Nothing AndAlso _deleted.Contains(s.ParentUID.Value))
                If goal.RootUID = goal.ParentUID Then goal.RootUID = Nothing
                goal.ParentUID = Nothing
            Next
            ' Handles deeper descendants. Grandchild D with ParentUID = C and RootUID = P keeps
            ' its parent C, but its root link to the deleted P is cleared.
            For Each goal In context.TaskGoalsSet.Where(Function(s) s.RootUID IsNot Nothing AndAlso _deleted.Contains(s.RootUID.Value))
                goal.RootUID = Nothing
            Next
            context.TaskGoalsSet.RemoveRange(context.TaskGoalsSet.Where(Function(s) _deleted.Contains(s.GoalUID)))
        End Sub

        ''' <summary>
        ''' Lets a shared DataComponentContext stage this repository's work on its entities context.
        ''' Committing is left to that caller, and the pending sets are not cleared here.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Returns the goals assigned to a roadmap as they would look after saving. Assignments
        ''' include pending new ones and omit deleted ones. Pending new or changed goals replace
        ''' their database versions, and deleted goals are left out.
        ''' </summary>
        Public Function GetRoadmapGoals(roadmapId As Guid) As IList(Of Goal) Implements IGoalsRepository.GetRoadmapGoals
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                ' The assigned Ids come from GetRoadmapGoalAssignments, so an assignment that is
                ' added but not yet saved already makes its goal appear.
                Dim assignedIds = GetRoadmapGoalAssignments(context, roadmapId).Select(Function(assignment) assignment.GoalId)
                Dim pendingGoals = _new.Union(_changed).Where(Function(s) assignedIds.Contains(s.Id))
                ' Database rows with these Ids are skipped so that a pending goal is not also
                ' returned in its stored version, and deleted goals disappear before saving.
                Dim excludedIds = pendingGoals.Select(Function(s) s.Id).Union(_deleted)
                ' Pending goals are appended as the caller's own objects and do not pass through
                ' SetGoalsData.
                Return GetGoals(context, Function(s) Not excludedIds.Contains(s.Id) AndAlso assignedIds.Contains(s.Id)).Union(pendingGoals).ToList
            End Using
        End Function

        ''' <summary>
        ''' For each kind of reference, collects the distinct referenced Ids and the goals that hold
        ''' such a reference. This lets SetGoalsData fetch each kind's display data in one call, and
        ''' goals with a Nothing reference are never looked up.
        ''' </summary>
        Private Class References
            Public Property ParentIds As New HashSet(Of Guid)
            Public Property TypeIds As New HashSet(Of Guid)
            Public Property StateIds As New HashSet(Of Guid)
            Public Property SymbolIds As New HashSet(Of Guid)
            Public Property CategoryIds As New HashSet(Of Guid)
            Public Property GroupIds As New HashSet(Of Guid)
            Public Property ProjectIds As New HashSet(Of Guid)

            Public Property GoalsWithParent As New HashSet(Of Goal)
            Public Property GoalsWithType As New HashSet(Of Goal)
            Public Property GoalsWithState As New HashSet(Of Goal)
            Public Property GoalsWithSymbol As New HashSet(Of Goal)
            Public Property GoalsWithCategory As New HashSet(Of Goal)
            Public Property GoalsWithGroup As New HashSet(Of Goal)
            Public Property GoalsWithProject As New HashSet(Of Goal)
        End Class

        ''' <summary>
        ''' A pending new or changed goal wins first. Next, a pending delete makes the goal absent.
        ''' Only otherwise is the database queried, and an Id found nowhere yields Nothing.
        ''' </summary>
        Public Function GetGoal(id As Guid) As Goal Implements IGoalsRepository.GetGoal
            Dim pendingGoal = _new.Union(_changed).FirstOrDefault(Function(s) s.Id = id)
            If pendingGoal IsNot Nothing Then
                Return pendingGoal
            ElseIf _deleted.Contains(id) Then
                Return Nothing
            Else
                Using context = _contextFactory.Invoke.SetAsReadOnly
                    context.Database.Connection.Open()
                    Return GetGoals(context, Function(s) s.Id = id).FirstOrDefault
                End Using
            End If
        End Function

        ''' <summary>
        ''' Returns the database goals whose Ids are neither pending nor deleted, with display data
        ''' added, plus the pending new and changed goals unchanged.
        ''' </summary>
        Public Function GetGoals() As IList(Of Goal) Implements IGoalsRepository.GetGoals
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                ' Inside this With block, .Contains refers to this union of pending and deleted
                ' Ids.
                With _new.Union(_changed).Select(Function(s) s.Id).Union(_deleted)
                    Return GetGoals(context, Function(s) Not .Contains(s.Id)).Union(_new.Union(_changed)).ToList
                End With
            End Using
        End Function

        ''' <summary>
        ''' The projection into Goal and the Where on the caller's expression stay one queryable.
        ''' Callers therefore filter by Goal properties such as Id, and the filter is part of the
        ''' query before ToList loads the rows. The loaded goals then get their display data.
        ''' </summary>
        Private Function GetGoals(context As Entities, query As Expression(Of Func(Of Goal, Boolean))) As IList(Of Goal)
            Dim goals = (From goal In context.TaskGoalsSet Select New Goal With {.CategoryId = goal.KategorieUID,
                                                                                .Color = goal.Farbe,
                                                                                .From = goal.Start,
                                                                                .GroupId = goal.GruppeUID,
                                                                                .Id = goal.GoalUID,
                                                                                .Name = goal.Bezeichnung,
                                                                                .Note = goal.Notiz,
                                                                                .ParentId = goal.ParentUID,
                                                                                .PlannedEffort = goal.PlanAufwand,
                                                                                .PlannedEffortInterval = goal.PlanAufwandIntervall,
                                                                                .PlannedFrom = goal.PlanStart,
                                                                                .PlannedUntil = goal.PlanEnde,
                                                                                .Priority = goal.Prio,
                                                                                .ProjectId = goal.ProjektUID,
                                                                                .RootId = goal.RootUID,
                                                                                .Shortname = goal.Kürzel,
                                                                                .SortId = goal.SortId,
                                                                                .StateId = goal.StatusUID,
                                                                                .Step = goal.Step,
                                                                                .SymbolId = goal.SymbolUID,
                                                                                .TypeId = goal.TypUID,
                                                                                .Until = goal.Ende}).Where(query).ToList
            SetGoalsData(context, goals)
            Return goals
        End Function

        ''' <summary>
        ''' Only non-Nothing Ids are collected, which is what allows the SetGoal methods to read
        ''' .Value on the goals they receive. The HashSets keep each Id once, so ten goals that
        ''' share one type produce a single type Id to look up.
        ''' </summary>
        Private Function GetReferences(goals As IEnumerable(Of Goal)) As References
            Dim result As New References
            For Each goal In goals
                If goal.ParentId IsNot Nothing Then
                    result.ParentIds.Add(goal.ParentId.Value)
                    result.GoalsWithParent.Add(goal)
                End If
                If goal.TypeId IsNot Nothing Then
                    result.TypeIds.Add(goal.TypeId.Value)
                    result.GoalsWithType.Add(goal)
                End If
                If goal.StateId IsNot Nothing Then
                    result.StateIds.Add(goal.StateId.Value)
                    result.GoalsWithState.Add(goal)
                End If
                If goal.SymbolId IsNot Nothing Then
                    result.SymbolIds.Add(goal.SymbolId.Value)
                    result.GoalsWithSymbol.Add(goal)
                End If
                If goal.CategoryId IsNot Nothing Then
                    result.CategoryIds.Add(goal.CategoryId.Value)
                    result.GoalsWithCategory.Add(goal)
                End If
                If goal.GroupId IsNot Nothing Then
                    result.GroupIds.Add(goal.GroupId.Value)
                    result.GoalsWithGroup.Add(goal)
                End If
                If goal.ProjectId IsNot Nothing Then
                    result.ProjectIds.Add(goal.ProjectId.Value)
                    result.GoalsWithProject.Add(goal)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Each reference kind is looked up independently. A goal without a given reference is
        ''' simply absent from that kind's goal set and keeps its current values.
        ''' </summary>
        Private Sub SetGoalsData(context As Entities, goals As IEnumerable(Of Goal))
            With GetReferences(goals)
                SetGoalParents(context, .ParentIds, .GoalsWithParent)
                SetGoalTypes(context, .TypeIds, .GoalsWithType)
                SetGoalStates(context, .StateIds, .GoalsWithState)
                SetGoalSymbols(context, .SymbolIds, .GoalsWithSymbol)
                SetGoalCategories(context, .CategoryIds, .GoalsWithCategory)
                SetGoalGroups(context, .GroupIds, .GoalsWithGroup)
                SetGoalProjects(context, .ProjectIds, .GoalsWithProject)
            End With
        End Sub

        ''' <summary>
        ''' A parent Id with no database row leaves ParentName unchanged. This covers, for example,
        ''' a parent that is still pending in _new.
        ''' </summary>
        Private Sub SetGoalParents(context As Entities, parentIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim parents = GetGoalData(context, parentIds)
            Dim goalParent As GoalData = Nothing
            For Each goal In goals
                If parents.TryGetValue(goal.ParentId.Value, goalParent) Then goal.ParentName = goalParent.Name
            Next
        End Sub

        ''' <summary>
        ''' Each SetGoal method follows the same pattern: fetch the display data for all referenced
        ''' Ids as a dictionary keyed by Id, then copy the fields of each goal's match. Goals with
        ''' no match keep their current values.
        ''' </summary>
        Private Sub SetGoalTypes(context As Entities, typeIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim types = GetTypeData(context, typeIds)
            Dim pickedType As TypeData = Nothing
            For Each goal In goals
                If types.TryGetValue(goal.TypeId.Value, pickedType) Then goal.TypeIcon = pickedType.Icon
            Next
        End Sub

        Private Sub SetGoalStates(context As Entities, stateIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim states = GetStateData(context, stateIds)
            Dim pickedState As StateData = Nothing
            For Each goal In goals
                ' Only the state's Icon is copied; the type and symbol lookups likewise copy just
                ' an Icon.
                If states.TryGetValue(goal.StateId.Value, pickedState) Then goal.StateIcon = pickedState.Icon
            Next
        End Sub

        Private Sub SetGoalSymbols(context As Entities, symbolIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim symbols = GetSymbolsData(context, symbolIds)
            Dim pickedSymbol As SymbolData = Nothing
            For Each goal In goals
                If symbols.TryGetValue(goal.SymbolId.Value, pickedSymbol) Then goal.SymbolIcon = pickedSymbol.Icon
            Next
        End Sub

        ''' <summary>
        ''' The category, group and project lookups copy both a name and a color onto the goal.
        ''' </summary>
        Private Sub SetGoalCategories(context As Entities, categoryIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim categories = GetCategoryData(context, categoryIds)
            Dim pickedCategory As CategoryData = Nothing
            For Each goal In goals
                If categories.TryGetValue(goal.CategoryId.Value, pickedCategory) Then
                    goal.CategoryName = pickedCategory.Name
                    goal.CategoryColor = pickedCategory.Color
                End If
            Next
        End Sub

        Private Sub SetGoalGroups(context As Entities, groupIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim groups = GetGroupData(context, groupIds)
            Dim pickedGroup As GroupData = Nothing
            For Each goal In goals
                If groups.TryGetValue(goal.GroupId.Value, pickedGroup) Then
                    goal.GroupName = pickedGroup.Name
                    goal.GroupColor = pickedGroup.Color
                End If
            Next
        End Sub

        Private Sub SetGoalProjects(context As Entities, projectIds As IEnumerable(Of Guid), goals As IEnumerable(Of Goal))
            Dim projects = GetProjectData(context, projectIds)
            Dim pickedProject As ProjectData = Nothing
            For Each goal In goals
                If projects.TryGetValue(goal.ProjectId.Value, pickedProject) Then
                    goal.ProjectName = pickedProject.Name
                    goal.ProjectColor = pickedProject.Color
                End If
            Next
        End Sub

        ''' <summary>
        ''' A small projection of a goal's Id, Name and Color, used here to resolve parent names.
        ''' </summary>
        Public Class GoalData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Color As Integer
        End Class

        ''' <summary>
        ''' Shared so other code can resolve goal display data within its own context. It reads the
        ''' database only, so pending goals are not included. Ids with no row are absent from the
        ''' result, and duplicate Ids in goalIds do not matter.
        ''' </summary>
        Public Shared Function GetGoalData(context As Entities, goalIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, GoalData)
            Return (From goal In context.TaskGoalsSet Where goalIds.Contains(goal.GoalUID) Select New GoalData With {.Id = goal.GoalUID, .Name = goal.Bezeichnung, .Color = goal.Farbe}).ToDictionary(Function(s) s.Id, Function(s) s)
        End Function
#End Region

#Region "Assignments"
        ''' <summary>
        ''' Assignments created since the last save, which SaveNewAssignments inserts. The reads
        ''' already include them for their goal or roadmap.
        ''' </summary>
        Private ReadOnly _newAssignments As New HashSet(Of GoalAssignment)
        ''' <summary>
        ''' Ids of saved assignments queued for removal. The reads drop database rows with these
        ''' Ids.
        ''' </summary>
        Private ReadOnly _deletedAssignments As New HashSet(Of Guid)

        ''' <summary>
        ''' Nothing and assignments that are already pending are ignored. Assignments have no change
        ''' tracking; they are only added or deleted.
        ''' </summary>
        Public Sub AddAssignment(assignment As GoalAssignment) Implements IGoalsRepository.AddAssignment
            If assignment IsNot Nothing AndAlso Not _newAssignments.Contains(assignment) Then _newAssignments.Add(assignment)
        End Sub

        ''' <summary>
        ''' An assignment still pending as new is just dropped from _newAssignments. Otherwise its
        ''' Id is queued for removal from the database.
        ''' </summary>
        Public Sub DeleteAssignment(assignment As GoalAssignment) Implements IGoalsRepository.DeleteAssignment
            If assignment IsNot Nothing AndAlso Not _newAssignments.Remove(assignment) Then _deletedAssignments.Add(assignment.Id)
        End Sub

        Private Sub SaveNewAssignments(context As Entities)
            context.GoalzuweisungenSet.AddRange(_newAssignments.Select(
                Function(assignment) New Goalzuweisungen With {.GoalUID = assignment.GoalId,
                                                               .RoadmapUID = assignment.RoadmapId,
                                                               .ZuweisungUID = assignment.Id}))
        End Sub

        ''' <summary>
        ''' Removes rows by assignment Id. Rows belonging to deleted goals are removed separately by
        ''' SaveDeleted, which is staged earlier.
        ''' </summary>
        Private Sub SaveDeletedAssignments(context As Entities)
            context.GoalzuweisungenSet.RemoveRange(context.GoalzuweisungenSet.Where(Function(s) _deletedAssignments.Contains(s.ZuweisungUID)))
        End Sub

        ''' <summary>
        ''' A public read that opens its own context. The result merges the goal's saved and pending
        ''' assignments.
        ''' </summary>
        Public Function GetGoalAssignments(goalId As Guid) As IList(Of GoalAssignment) Implements IGoalsRepository.GetGoalAssignments
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                Return GetGoalAssignments(context, goalId)
            End Using
        End Function

        ''' <summary>
        ''' Database rows whose Id is pending as new or queued for deletion are excluded. The goal's
        ''' pending new assignments are then appended without roadmap display data.
        ''' </summary>
        Private Function GetGoalAssignments(context As Entities, goalId As Guid) As IList(Of GoalAssignment)
            Dim pendingAssignments = _newAssignments.Where(Function(assignment) assignment.GoalId = goalId)
            With pendingAssignments.Select(Function(assignment) assignment.Id).Union(_deletedAssignments)
                Return GetGoalAssignments(context, Function(s) Not .Contains(s.Id) AndAlso s.GoalId = goalId).Union(pendingAssignments).ToList
            End With
        End Function

        ''' <summary>
        ''' The same merge as for a goal, filtered by roadmap instead. GetRoadmapGoals relies on it
        ''' to decide which goals belong to the roadmap.
        ''' </summary>
        Private Function GetRoadmapGoalAssignments(context As Entities, roadmapId As Guid) As IList(Of GoalAssignment)
            Dim pendingAssignments = _newAssignments.Where(Function(assignment) assignment.RoadmapId = roadmapId)
            With pendingAssignments.Select(Function(assignment) assignment.Id).Union(_deletedAssignments)
                Return GetGoalAssignments(context, Function(s) Not .Contains(s.Id) AndAlso s.RoadmapId = roadmapId).Union(pendingAssignments).ToList
            End With
        End Function

        ''' <summary>
        ''' As in the goal query, the projection and the caller's expression are composed before
        ''' ToList. Each loaded assignment then gets its roadmap name and color.
        ''' </summary>
        Private Function GetGoalAssignments(context As Entities, query As Expression(Of Func(Of GoalAssignment, Boolean))) As IList(Of GoalAssignment)
            Dim assignments = (From assignment In context.GoalzuweisungenSet Select New GoalAssignment With {.GoalId = assignment.GoalUID,
                                                                                                             .Id = assignment.ZuweisungUID,
                                                                                                             .RoadmapId = assignment.RoadmapUID}).Where(query).ToList
            SetGoalAssignmentData(context, assignments)
            Return assignments
        End Function

        ''' <summary>
        ''' Looks up all referenced roadmaps in one call to RoadmapsRepository.GetRoadmapData. An
        ''' assignment whose roadmap is not found keeps its name and color unchanged.
        ''' </summary>
        Private Sub SetGoalAssignmentData(context As Entities, assignments As IEnumerable(Of GoalAssignment))
            Dim roadmaps = RoadmapsRepository.GetRoadmapData(context, assignments.Select(Function(s) s.RoadmapId))
            Dim roadmap As RoadmapsRepository.RoadmapData = Nothing
            For Each assignment In assignments
                If roadmaps.TryGetValue(assignment.RoadmapId, roadmap) Then
                    assignment.RoadmapName = roadmap.Name
                    assignment.RoadmapColor = roadmap.Color
                End If
            Next
        End Sub
#End Region

    End Class
End Namespace
