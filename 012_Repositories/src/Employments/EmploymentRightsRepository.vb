' Keeps employment rights in memory as pending new, changed and deleted sets and answers reads by
' combining database rows with those sets. Reads open their own read-only context from the factory
' and project ADR_Rechte rows into EmploymentRight objects through the shared GetRights helpers.
' Writes go nowhere until SaveChanges copies the pending sets into a caller-supplied context.
' SaveChanges does not clear the sets; ClearChanges does that separately.
Imports Models.EmploymentRights
Imports Lorvator.DataModels.HumanResources

Namespace Employments

Public Class EmploymentRightsRepository
	Implements IEmploymentRightsRepository

	''' <summary>
	''' Each read calls this factory for a fresh context and disposes it at the end of that read.
	''' </summary>
	Dim _contextFactory As Func(Of Entities)

	Public Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

		_contextFactory = contextFactory
	End Sub

	Public Sub Add(right As EmploymentRight) Implements IEmploymentRightsRepository.Add
		If right Is Nothing Then Return

		_new.Add(right)
	End Sub

	Public Sub Delete(right As EmploymentRight) Implements IEmploymentRightsRepository.Delete
		' A right already marked deleted is ignored, so a second Delete has no effect.
		If right Is Nothing OrElse _deleted.Contains(right.Id) Then Return

		' A right that was only added is dropped from the pending additions, so no delete is ever
		' issued for a row that was never saved.
		If _new.Contains(right) Then
			_new.Remove(right)
		Else
			_deleted.Add(right.Id)
		End If

		_changed.Remove(right)
	End Sub

	Public Sub MarkAsChanged(right As EmploymentRight) Implements IEmploymentRightsRepository.MarkAsChanged
		' A pending new right is written in full by SaveNew, so it is not also tracked as changed.
		If right Is Nothing OrElse _new.Contains(right) Then Return

		_changed.Add(right)
	End Sub

	''' <summary>
	''' Reads only the database; pending additions, changes and deletions are not merged into this
	''' result.
	''' </summary>
	Public Function GetEmploymentRights(employmentId As Guid, Optional type As HumanResourcesEnums.MitarbeiterrechteTypen? = Nothing) As IList(Of EmploymentRight) Implements IEmploymentRightsRepository.GetEmploymentRights
		Using context = _contextFactory.Invoke
			Dim date_ As Date
			Dim withTypes As Boolean
			Dim cancelledRoles As IQueryable(Of Guid)
			Dim inheritedRoles As IEnumerable(Of Guid)
			Dim assignedRoles As List(Of Guid)

			' Reading role assignments through the same context lets the role-id queries below
			' combine with the rights query.
			context.SetAsReadOnly

			inheritedRoles = (New DefaultRoleAssignmentsRepository(_contextFactory)).GetEmploymentRoleAssignments(context, employmentId).Select(Function(s) s.RoleId).Distinct
			cancelledRoles = From s In context.FST_MitarbeiterrollenSet Where s.Storno Select s.RolleUID
			date_ = Date.Today
			' Only roles with no end date or one on or after today count. For example, a role
			' ending yesterday is excluded.
			assignedRoles = (From role In context.ADR_RollenSet
							 Where role.BeschäftigungUID = employmentId AndAlso (Not role.GültigBis.HasValue OrElse role.GültigBis.Value >= date_)
							 Select role.RolleUID).ToList
			withTypes = type.HasValue

			' A right passes if its type matches when a type is given, its role is not cancelled,
			' and it belongs to an inherited or assigned role or directly to the employment. A
			' right with no role but this employment id passes both the cancellation test and the
			' last clause.
			Return GetRights(context, Function(s) If(withTypes, s.Typ = CInt(type.Value), True) AndAlso
													  (Not s.MitarbeiterrolleUID.HasValue OrElse Not cancelledRoles.Contains(s.MitarbeiterrolleUID.Value)) AndAlso
													  (s.MitarbeiterrolleUID.HasValue AndAlso inheritedRoles.Contains(s.MitarbeiterrolleUID.Value) OrElse
													   s.MitarbeiterrolleUID.HasValue AndAlso assignedRoles.Contains(s.MitarbeiterrolleUID.Value) OrElse
													   s.BeschäftigungUID.HasValue AndAlso s.BeschäftigungUID.Value = employmentId))
		End Using
	End Function

	Public Function GetRight(id As Guid) As EmploymentRight Implements IEmploymentRightsRepository.GetRight
		' Pending edits win over stored rows: changed first, then new, then the database, unless
		' the id was deleted.
		Dim result = _changed.FirstOrDefault(Function(x) x.Id = id)

		If result Is Nothing Then result = _new.FirstOrDefault(Function(x) x.Id = id)
		If result Is Nothing AndAlso Not _deleted.Contains(id) Then result = GetRights(Function(x) x.RechtUID = id).FirstOrDefault

		Return result
	End Function

	Public Function GetRoleRights(roleId As Guid) As IList(Of EmploymentRight) Implements IEmploymentRightsRepository.GetRoleRights
		Dim result As List(Of EmploymentRight)

		result = GetRights(Function(x) x.MitarbeiterrolleUID IsNot Nothing AndAlso x.MitarbeiterrolleUID.Value = roleId)

		Dim changedAndDeletedIds = GetChangedAndDeletedIds()

		' Stored rows that are changed or deleted are removed, and pending versions with this role
		' are appended, so an edited right appears once in its current form.
		result.RemoveAll(Function(x) changedAndDeletedIds.Contains(x.Id))
		result.AddRange(_changed.Where(Function(x) x.RoleId.HasValue AndAlso x.RoleId.Value = roleId))
		result.AddRange(_new.Where(Function(x) x.RoleId.HasValue AndAlso x.RoleId.Value = roleId))

		Return result
	End Function

	Private Function GetRights(query As Expressions.Expression(Of Func(Of ADR_Rechte, Boolean))) As List(Of EmploymentRight)
		Using context = _contextFactory.Invoke
			context.SetAsReadOnly

			Return GetRights(context, query)
		End Using
	End Function

	''' <summary>
	''' The filter and projection run in the database; ToList materialises before the caller
	''' disposes the context.
	''' </summary>
	Private Function GetRights(context As Entities, query As Expressions.Expression(Of Func(Of ADR_Rechte, Boolean))) As List(Of EmploymentRight)
		Dim rights = context.ADR_RechteSet.Where(query)

		Return (From right In rights
				Select New EmploymentRight With {.EmploymentId = right.BeschäftigungUID,
												 .Id = right.RechtUID,
												 .RoleId = right.MitarbeiterrolleUID,
												 .Type = CType(right.Typ, HumanResourcesEnums.MitarbeiterrechteTypen),
												 .Value = right.Wert}).ToList
	End Function

	Private Function GetChangedAndDeletedIds() As HashSet(Of Guid)
		Dim result As New HashSet(Of Guid)

		For i = 0 To _changed.Count - 1
			result.Add(_changed(i).Id)

		Next

		For i = 0 To _deleted.Count - 1
			result.Add(_deleted(i))

		Next

		Return result
	End Function

	Dim _changed As New HashSet(Of EmploymentRight)
	Dim _deleted As New HashSet(Of Guid)
	Dim _new As New HashSet(Of EmploymentRight)

	Public Sub ClearChanges() Implements IEmploymentRightsRepository.ClearChanges
		_changed.Clear()
		_deleted.Clear()
		_new.Clear()
	End Sub

	Public Sub SaveChanges(context As Entities)
		' Only stages the edits in the context; committing is left to the caller.
		If _changed.Count > 0 Then SaveChanged(context, _changed)
		If _deleted.Count > 0 Then SaveDeleted(context, _deleted)
		If _new.Count > 0 Then SaveNew(context, _new)
	End Sub

	Private Shared Sub SaveChanged(context As Entities, rights As IEnumerable(Of EmploymentRight))
		Dim changedIds = rights.Select(Function(x) x.Id)
		Dim changedValues = context.ADR_RechteSet.Where(Function(x) changedIds.Contains(x.RechtUID)).ToDictionary(Function(x) x.RechtUID, Function(x) x)
		Dim entity As ADR_Rechte = Nothing

		For Each right As EmploymentRight In rights
			' Changed rights whose row no longer exists are skipped silently.
			If Not changedValues.TryGetValue(right.Id, entity) Then Continue For

			entity.BeschäftigungUID = right.EmploymentId
			entity.MitarbeiterrolleUID = right.RoleId
			entity.Typ = CInt(right.Type)
			entity.Wert = right.Value

		Next
	End Sub

	Private Shared Sub SaveDeleted(context As Entities, rights As IEnumerable(Of Guid))
		context.ADR_RechteSet.RemoveRange(context.ADR_RechteSet.Where(Function(x) rights.Contains(x.RechtUID)).ToList)
	End Sub

	Private Shared Sub SaveNew(context As Entities, rights As IEnumerable(Of EmploymentRight))
		Dim entities As New List(Of ADR_Rechte)

		For Each right As EmploymentRight In rights
			entities.Add(New ADR_Rechte With {.BeschäftigungUID = right.EmploymentId,
											  .MitarbeiterrolleUID = right.RoleId,
											  .RechtUID = right.Id,
											  .Typ = CInt(right.Type),
											  .Wert = right.Value})

		Next

		context.ADR_RechteSet.AddRange(entities)
	End Sub

End Class

End Namespace
