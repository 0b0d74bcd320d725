' Keeps edits to default role assignments in memory until they are saved, and answers reads as if
' those edits were already stored. Each read runs a database query, then drops the rows whose ids
' are pending as changed or deleted. It then appends the in-memory changed and new assignments
' that match the same filter. SaveChanges copies the pending sets into a context the caller
' supplies, and ClearChanges empties them; nothing shown calls ClearChanges after a save.
Imports Lorvator.DataModels.HumanResources
Imports Models.EmploymentRights
Imports HumanResourcesEnums

Namespace Employments
Partial Public Class DefaultRoleAssignmentsRepository
	Implements IDefaultAssignmentsRepository

#Region "Fields"

	''' <summary>
	''' Each read creates its own context through this factory and disposes it afterwards.
	''' </summary>
	Private ReadOnly _contextFactory As Func(Of Entities)

	''' <summary>
	''' Assignments that already exist in the database and were edited in memory; new assignments
	''' are never added here, because SaveNew already writes their current state.
	''' </summary>
	Private ReadOnly _changed As New HashSet(Of DefaultAssignment)
	''' <summary>
	''' Only ids are needed for deletions, because SaveDeleted looks the rows up again by key.
	''' </summary>
	Private ReadOnly _deleted As New HashSet(Of Guid)
	Private ReadOnly _new As New HashSet(Of DefaultAssignment)
#End Region


	Public Sub New(contextFactory As Func(Of Entities))
		If (contextFactory Is Nothing) Then
			Throw New ArgumentNullException(NameOf(contextFactory))
		End If

		_contextFactory = contextFactory
	End Sub


	Public Sub Add(assignment As DefaultAssignment) Implements IDefaultAssignmentsRepository.Add
		If assignment Is Nothing Then Return

		_new.Add(assignment)
	End Sub
	''' <summary>
	''' Deleting a pending new assignment just drops it from _new, so it never reaches the database.
	''' It is also taken out of _changed, so SaveChanges will not update a row it is removing.
	''' </summary>
	Public Sub Delete(assignment As DefaultAssignment) Implements IDefaultAssignmentsRepository.Delete
		If assignment Is Nothing Then Return
		If _deleted.Contains(assignment.Id) Then Return

		If _new.Contains(assignment) Then
			_new.Remove(assignment)
		Else
			_deleted.Add(assignment.Id)
		End If
		_changed.Remove(assignment)
	End Sub
	Public Sub MarkAsChanged(assignment As DefaultAssignment) Implements IDefaultAssignmentsRepository.MarkAsChanged
		If assignment Is Nothing Then Return
		If _new.Contains(assignment) Then Return

		_changed.Add(assignment)
	End Sub

	''' <summary>
	''' Retrieves All Default Role Assignments for the given Role (based on the given Role ID) 
	''' </summary>
	Public Function GetRoleAssignments(roleId As Guid) As IList(Of DefaultAssignment) Implements IDefaultAssignmentsRepository.GetRoleAssignments
		' Get All entities that didn't change yet from the Database.
		Dim assignments = GetAssignments(Function(x) x.RolleUID = roleId)
		' Changed rows are removed even if they still match, then re-added from memory below.
		' Example: A is stored with role R1 and edited to R2. A query for R1 drops A and does not
		' re-add it; a query for R2 gets A from _changed.
		If _changed.Count > 0 OrElse _deleted.Count > 0 Then
			Dim deletedAndChanged = New HashSet(Of Guid)(_changed.Select(Function(x) x.Id).Union(_deleted))
			assignments.RemoveAll(Function(x) deletedAndChanged.Contains(x.Id))
		End If
		If _changed.Count > 0 OrElse _new.Count > 0 Then
			Dim filter = Function(ass As DefaultAssignment) ass.RoleId = roleId
			' Changed Ones: When an entitiy got changed from the Database (from OUTSIDE this Repository) it would possibly no longer have the correct Role Selected.
			' This has to be checked here & fixed.
			assignments.AddRange(_changed.Where(filter))
			' Add all new entities whose Role has this filter.
			assignments.AddRange(_new.Where(filter))
		End If
		Return assignments
	End Function
	''' <summary>
	''' Uses its own read-only context, unlike the overload below, which reads through the caller's
	''' context and so sees that context's state.
	''' </summary>
	Public Function GetEmploymentRoleAssignments(employmentId As Guid) As IList(Of DefaultAssignment) Implements IDefaultAssignmentsRepository.GetEmploymentRoleAssignments
		Dim result As IList(Of DefaultAssignment)
		Using context As Entities = _contextFactory()
			context.SetAsReadOnly()
			result = GetEmploymentRoleAssignments(context, employmentId)
		End Using
		Return result
	End Function
	Public Function GetEmploymentRoleAssignments(context As Entities, employmentId As Guid) As IList(Of DefaultAssignment)
		' The employment's company is found through its home business, so an employment whose
		' business row is missing yields no entry.
		Dim entry = (From emp In context.ADR_BeschäftigungenSet
					 Join business In context.FST_BetriebeSet On emp.StammbetriebUID Equals business.BetriebUID
					 Where emp.BeschäftigungUID = employmentId
					 Select emp.StammbetriebUID, emp.StammabteilungUID, business.FirmaUID, emp.Mitarbeiterkategorie, emp.MitarbeitergruppeUID).FirstOrDefault

		' An unknown employment gives an empty array rather than Nothing.
		If entry Is Nothing Then Return New DefaultAssignment() {}

		' Guid.Empty acts as a wildcard in each array. For an employment at company C, business B,
		' department D, an assignment stored as (C, Empty, Empty) matches, while (C2, B, D) does
		' not.
		Dim companies As Guid() = {entry.FirmaUID, Guid.Empty}
		Dim businesses As Guid() = {entry.StammbetriebUID, Guid.Empty}
		Dim departments As Guid() = {entry.StammabteilungUID, Guid.Empty}

		' Get All entities that didn't change yet from the Database.
		Dim assignments = GetAssignments(context, Function(s As FST_Mitarbeiterrollen_Standardzuweisungen) companies.Contains(s.FirmaUID) AndAlso
											 businesses.Contains(s.BetriebUID) AndAlso
											 departments.Contains(s.AbteilungUID) AndAlso
											 (Not s.Mitarbeiterkategorie.HasValue OrElse s.Mitarbeiterkategorie.Value = entry.Mitarbeiterkategorie) AndAlso
											 (Not s.MitarbeitergruppeUID.HasValue OrElse s.MitarbeitergruppeUID.Value = entry.MitarbeitergruppeUID))

		' Same overlay as in GetRoleAssignments: pending ids are removed first, then matching
		' in-memory entries are appended.
		If _changed.Count > 0 OrElse _deleted.Count > 0 Then
			Dim deletedAndChanged = New HashSet(Of Guid)(_changed.Select(Function(x) x.Id).Union(_deleted))
			assignments.RemoveAll(Function(x) deletedAndChanged.Contains(x.Id))
		End If
		If _changed.Count > 0 OrElse _new.Count > 0 Then
			' Repeats the database filter in memory. A stored category or group of Nothing matches
			' any employment. The category enum is compared as Integer, because the database
			' column holds the number.
			Dim filterChanged = Function(ass As DefaultAssignment) companies.Contains(ass.CompanyId) AndAlso
										businesses.Contains(ass.BusinessId) AndAlso
										departments.Contains(ass.DepartmentId) AndAlso
										(Not ass.EmploymentCategory.HasValue OrElse CInt(ass.EmploymentCategory.Value).Equals(entry.Mitarbeiterkategorie)) AndAlso
										(Not ass.EmploymentGroupId.HasValue OrElse ass.EmploymentGroupId.Value.Equals(entry.MitarbeitergruppeUID))
			' Changed Ones: When an entitiy got changed from the Database (from OUTSIDE this Repository) it would possibly no longer have the correct Role Selected.
			' This has to be checked here & fixed.
			assignments.AddRange(_changed.Where(filterChanged))
			' Add all new entities whose Role has this filter.
			assignments.AddRange(_new.Where(filterChanged))
		End If
		Return assignments
	End Function
	Private Function GetAssignments(query As System.Linq.Expressions.Expression(Of Func(Of FST_Mitarbeiterrollen_Standardzuweisungen, Boolean))) As List(Of DefaultAssignment)
		Dim allAssignments As List(Of DefaultAssignment)
		Using context As Entities = _contextFactory()
			context.SetAsReadOnly()
			allAssignments = GetAssignments(context, query)
		End Using
		Return allAssignments
	End Function

	''' <summary>
	''' Because the query is an expression, the Where and the projection into DefaultAssignment are
	''' translated into a single database query, not run in memory.
	''' </summary>
	Private Shared Function GetAssignments(context As Entities, query As System.Linq.Expressions.Expression(Of Func(Of FST_Mitarbeiterrollen_Standardzuweisungen, Boolean))) As List(Of DefaultAssignment)
		Return context.FST_Mitarbeiterrollen_StandardzuweisungenSet.Where(query).Select(Function(x) New DefaultAssignment With {
			.Id = x.ZuweisungUID,
			.RoleId = x.RolleUID,
			.EmploymentCategory = CType(x.Mitarbeiterkategorie, HumanResourcesEnums.MitarbeiterKategorie?),
			.BusinessId = x.BetriebUID,
			.CompanyId = x.FirmaUID,
			.DepartmentId = x.AbteilungUID,
			.EmploymentGroupId = x.MitarbeitergruppeUID}).ToList
	End Function

	Public Sub ClearChanges() Implements IDefaultAssignmentsRepository.ClearChanges
		_changed.Clear()
		_deleted.Clear()
		_new.Clear()
	End Sub

	''' <summary>
	''' Only stages the updates, deletes and inserts on the caller's context; nothing shown commits
	''' them or clears the pending sets.
	''' </summary>
	Public Sub SaveChanges(context As Entities)
		If _changed.Count > 0 Then
			SaveChanged(context, _changed)
		End If

		If _deleted.Count > 0 Then
			SaveDeleted(context, _deleted)
		End If

		If _new.Count > 0 Then
			SaveNew(context, _new)
		End If
	End Sub

#Region "Shared Helper"

	Private Shared Sub SaveChanged(context As Entities, assignments As IEnumerable(Of DefaultAssignment))
		Dim assignmentIds = assignments.Select(Function(ass) ass.Id)
		' Loads all edited rows in one query, keyed by id. An edited assignment whose row no
		' longer exists is skipped without error.
		Dim dbAssignmens = (From x In context.FST_Mitarbeiterrollen_StandardzuweisungenSet
							Where assignmentIds.Contains(x.ZuweisungUID)).ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
		Dim dbItems As FST_Mitarbeiterrollen_Standardzuweisungen = Nothing
		For Each item In assignments
			If dbAssignmens.TryGetValue(item.Id, dbItems) Then
				dbItems.AbteilungUID = item.DepartmentId
				dbItems.BetriebUID = item.BusinessId
				dbItems.FirmaUID = item.CompanyId
				dbItems.MitarbeitergruppeUID = item.EmploymentGroupId
				' Without the typed Nothing, If would infer Integer and store 0 instead of a null
				' category.
				dbItems.Mitarbeiterkategorie = If(item.EmploymentCategory.HasValue, CInt(item.EmploymentCategory), CType(Nothing, Integer?))

				dbItems.RolleUID = item.RoleId
			End If
		Next
	End Sub
	Private Shared Sub SaveDeleted(context As Entities, ids As IEnumerable(Of Guid))
		' The rows are loaded first because RemoveRange needs tracked entities.
		context.FST_Mitarbeiterrollen_StandardzuweisungenSet.RemoveRange(
			context.FST_Mitarbeiterrollen_StandardzuweisungenSet.Where(Function(x) ids.Contains(x.ZuweisungUID)).ToList)
	End Sub
	Private Shared Sub SaveNew(context As Entities, assignments As IEnumerable(Of DefaultAssignment))
		Dim newEntities = assignments.Select(Function(ass) As FST_Mitarbeiterrollen_Standardzuweisungen
												 Dim newDbAss As New FST_Mitarbeiterrollen_Standardzuweisungen With {
													 .AbteilungUID = ass.DepartmentId,
													 .BetriebUID = ass.BusinessId,
													 .FirmaUID = ass.CompanyId,
													 .MitarbeitergruppeUID = ass.EmploymentGroupId
												 }
												 newDbAss.Mitarbeiterkategorie = If(ass.EmploymentCategory.HasValue, CInt(ass.EmploymentCategory), CType(Nothing, Integer?))

												 newDbAss.RolleUID = ass.RoleId
												 ' The in-memory Id becomes the row key, so callers
												 ' must give each new assignment its own Id before
												 ' saving.
												 newDbAss.ZuweisungUID = ass.Id
												 Return newDbAss
											 End Function)
		context.FST_Mitarbeiterrollen_StandardzuweisungenSet.AddRange(newEntities)
	End Sub
#End Region
End Class
End Namespace
