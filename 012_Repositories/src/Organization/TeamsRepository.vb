' A repository for teams that buffers adds, edits and deletions in memory and writes them to the
' database only when SaveChanges runs. Pending work sits in three sets: changed teams, deleted
' team ids and new teams. Reads combine database rows with these sets, so callers see their own
' unsaved edits. Every database access creates a fresh context from the factory and disposes it
' before returning. The employment lookups read straight from the database and ignore pending
' changes.
Imports Lorvator.DataModels
Imports Models.Organization
Imports Models.Repositories

Namespace Organization
	Public Class TeamsRepository

		Implements IGenericRepository(Of Team), ITeamsRepository

		''' <summary>
		''' Called once per operation; each call must yield a new context, because every caller
		''' disposes it.
		''' </summary>
		Private _contextFactory As Func(Of HumanResources.Entities)

		Private _changedTeams As New HashSet(Of Team)

		Private _deletedTeams As New HashSet(Of Guid)

		Private _newTeams As New HashSet(Of Team)

		Public Sub New(contextFactory As Func(Of HumanResources.Entities))
			If (contextFactory Is Nothing) Then
				Throw New ArgumentNullException("contextFactory")
			End If

			_contextFactory = contextFactory
		End Sub

		Public Sub Add(item As Team) Implements IGenericRepository(Of Team).Add, ITeamsRepository.Add
			If (item IsNot Nothing AndAlso Not _newTeams.Contains(item)) Then
				_newTeams.Add(item)
			End If
		End Sub

		Public Sub Delete(item As Team) Implements IGenericRepository(Of Team).Delete, ITeamsRepository.Delete
			' A team already marked deleted is ignored, so deleting it twice does nothing.
			If (item IsNot Nothing AndAlso Not _deletedTeams.Contains(item.TeamUID)) Then
				' A team that was never saved is simply dropped from the new set, so no database
				' row is ever touched for it.
				If (Not _newTeams.Contains(item)) Then
					_deletedTeams.Add(item.TeamUID)
				Else
					_newTeams.Remove(item)
				End If
				' Forgets any pending edit, so a deleted team is not also updated on save.
				_changedTeams.Remove(item)
			End If
		End Sub

		Public Sub MarkAsChanged(item As Team) Implements IGenericRepository(Of Team).MarkAsChanged, ITeamsRepository.MarkAsChanged
			If (item IsNot Nothing AndAlso Not _changedTeams.Contains(item)) Then
				_changedTeams.Add(item)
			End If
		End Sub

		''' <summary>
		''' Lookup order is pending edits, then new teams, then the database; ids marked deleted
		''' return Nothing without opening a context.
		''' </summary>
		Public Function GetItem(id As Guid) As Team Implements IGenericRepository(Of Team).GetItem, ITeamsRepository.GetTeam
			Dim item = _changedTeams.FirstOrDefault(Function(x) x.TeamUID = id)

			If (item Is Nothing) Then
				item = _newTeams.FirstOrDefault(Function(x) x.TeamUID = id)
			End If

			If (item Is Nothing AndAlso Not _deletedTeams.Contains(id)) Then
				Using context = _contextFactory.Invoke()
					item = GetTeams(context).FirstOrDefault(Function(x) x.TeamUID = id)
				End Using
			End If

			Return item
		End Function

		Public Function GetItems(query As Models.Repositories.IQuery(Of Team)) As IEnumerable(Of Team) Implements IGenericRepository(Of Team).GetItems
			If (query Is Nothing) Then
				Throw New ArgumentNullException("query")
			End If

			Using context = _contextFactory.Invoke()
				' Database rows for edited or deleted teams are excluded here, so only the
				' in-memory versions of edited teams appear.
				Dim deletedOrChangedTeams = _changedTeams.Select(Function(x) x.TeamUID).Union(_deletedTeams)
				Dim allTeamsList = (From x In GetTeams(context)
									Where Not deletedOrChangedTeams.Contains(x.TeamUID)).Where(query.AsExpression()).ToList

				' The same query expression filters pending teams in memory. Example: with A
				' changed, B deleted and C new, B never appears, and A and C appear only if they
				' match.
				Dim changedTeams = _changedTeams.Union(_newTeams).AsQueryable.Where(query.AsExpression())

				allTeamsList.AddRange(changedTeams)

				' Database matches come first, followed by pending matches.
				Return allTeamsList
			End Using
		End Function

		Private Function GetTeams(ByVal context As HumanResources.Entities) As IQueryable(Of Team)
			Dim results = From x In context.ADR_TeamZuordnungenSet
						  Select x.TeamUID, x.BeschäftigungUID

			' The inner join drops any team with no matching FST_BetriebeSet row. EmploymentIds is
			' a subquery over all assignment rows for that team.
			Return (From x In context.FST_TeamsSet
					Join y In context.FST_BetriebeSet On x.BetriebUID Equals y.BetriebUID
					Let employmentIDs = (From s In results Where s.TeamUID = x.TeamUID Select s.BeschäftigungUID).AsEnumerable
					Select New Team With {.BusinessColor = y.Farbe,
										  .BusinessShortname = y.Kürzel,
										  .BusinessUID = x.BetriebUID,
										  .Color = x.Farbe,
										  .IsDeleted = x.Storno,
										  .IsPlanningTeam = x.Planungsteam,
										  .IsProjectTeam = x.Projektteam,
										  .IsSalesTeam = x.Umsatzteam,
										  .IsTipTeam = x.Trinkgeldteam,
										  .IsVacationTeam = x.Urlaubsteam,
										  .Name = x.Bezeichnung,
										  .Shortname = x.Kürzel,
										  .SortId = x.SortId,
										  .TeamUID = x.TeamUID,
										  .EmploymentIds = employmentIDs})
		End Function

		Public Sub ClearChanges() Implements IGenericRepository(Of Team).ClearChanges
			_changedTeams.Clear()
			_deletedTeams.Clear()
			_newTeams.Clear()
		End Sub

		''' <summary>
		''' No context is created when nothing is pending.
		''' </summary>
		Public Sub SaveChanges() Implements IGenericRepository(Of Team).SaveChanges
			If (_changedTeams.Count <> 0 OrElse
					_deletedTeams.Count <> 0 OrElse
					_newTeams.Count <> 0) Then

				Using context = _contextFactory.Invoke()
					context.Database.Connection.Open()
					SaveChanges(context)
					context.SaveChanges()
					' Runs only after context.SaveChanges succeeds; if that throws, the pending
					' sets survive for another attempt.
					ClearChanges()
				End Using
			End If
		End Sub

		''' <summary>
		''' Applies pending work to a caller's context without saving it. The caller must call
		''' context.SaveChanges and then ClearChanges, or the same work is applied again.
		''' </summary>
		Public Sub SaveChanges(context As HumanResources.Entities)
			If (_changedTeams.Count > 0) Then
				SaveChangedTeams(context)
			End If

			If (_deletedTeams.Count > 0) Then
				SaveDeletedTeams(context)
			End If

			If (_newTeams.Count > 0) Then
				SaveNewTeams(context)
			End If
		End Sub

		Private Sub SaveChangedTeams(context As HumanResources.Entities)
			Dim keyList = (From x In _changedTeams
						   Select x.TeamUID)
			' Loads all affected rows in one query, keyed by TeamUID.
			Dim updateList = context.FST_TeamsSet.Where(Function(x) keyList.Contains(x.TeamUID)).ToDictionary(Function(x) x.TeamUID, Function(x) x)
			Dim updateModel As HumanResources.FST_Teams = Nothing

			For Each item In _changedTeams
				' Changed teams with no database row, such as unsaved new ones, are skipped;
				' SaveNewTeams inserts those with their current values.
				If (updateList.TryGetValue(item.TeamUID, updateModel)) Then
					updateModel.BetriebUID = item.BusinessUID
					updateModel.Bezeichnung = item.Name
					updateModel.Farbe = item.Color
					updateModel.Kürzel = item.Shortname
					updateModel.Planungsteam = item.IsPlanningTeam
					updateModel.Projektteam = item.IsProjectTeam
					updateModel.SortId = item.SortId
					updateModel.Storno = item.IsDeleted
					updateModel.TeamUID = item.TeamUID
					updateModel.Trinkgeldteam = item.IsTipTeam
					updateModel.Umsatzteam = item.IsSalesTeam
					updateModel.Urlaubsteam = item.IsVacationTeam
				End If
			Next
		End Sub

		Private Sub SaveDeletedTeams(context As HumanResources.Entities)
			Dim delete = (From s In context.FST_TeamsSet
						  Where _deletedTeams.Contains(s.TeamUID))

			For Each item In delete
				' Deletion is soft: rows stay in the table with Storno set, so later reads return
				' them with IsDeleted true.
				item.Storno = True
			Next
		End Sub

		Private Sub SaveNewTeams(context As HumanResources.Entities)
			' EmploymentIds is not mapped, so no team assignment rows are created for new teams.
			Dim items = _newTeams.Select(Function(x) New HumanResources.FST_Teams With {.BetriebUID = x.BusinessUID,
																						 .Bezeichnung = x.Name,
																						 .Farbe = x.Color,
																						 .Kürzel = x.Shortname,
																						 .Planungsteam = x.IsPlanningTeam,
																						 .Projektteam = x.IsProjectTeam,
																						 .SortId = x.SortId,
																						 .Storno = x.IsDeleted,
																						 .TeamUID = x.TeamUID,
																						 .Trinkgeldteam = x.IsTipTeam,
																						 .Umsatzteam = x.IsSalesTeam,
																						 .Urlaubsteam = x.IsVacationTeam})

			context.FST_TeamsSet.AddRange(items)
		End Sub

		''' <summary>
		''' Reads only the database, ignoring pending edits, and includes teams whose Storno flag is
		''' set.
		''' </summary>
		Public Function GetTeams(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of Team) Implements ITeamsRepository.GetTeams
			Using context = _contextFactory.Invoke()
				context.SetAsReadOnly()

				Return (From s In GetTeams(context)
						Where ids.Contains(s.TeamUID)
						).ToList
			End Using
		End Function


		Public Function GetEmploymentTeams(ByVal employmentID As Guid) As IEnumerable(Of Team) Implements ITeamsRepository.GetEmploymentTeams
			Using context = _contextFactory.Invoke()
				context.SetAsReadOnly()

				Dim teamIDs = (From s In context.ADR_TeamZuordnungenSet
							   Where s.BeschäftigungUID = employmentID
							   Select s.TeamUID
							  )
				' Leaves out teams marked deleted.
				Dim teams = (From s In GetTeams(context)
							 Where teamIDs.Contains(s.TeamUID) AndAlso
								Not s.IsDeleted
							 ).ToList

				FillEmploymentTeamMemberInfo(context, teams, employmentID)

				Return teams
			End Using
		End Function

		Public Function GetEmploymentVacationTeams(ByVal employmentID As Guid) As IEnumerable(Of Team) Implements ITeamsRepository.GetEmploymentVacationTeams
			Using context = _contextFactory.Invoke()
				context.SetAsReadOnly()

				Dim teamIDs = (From s In context.ADR_TeamZuordnungenSet
							   Where s.BeschäftigungUID = employmentID
							   Select s.TeamUID
							  )
				' Filters on the vacation flag only; teams with Storno set are still returned.
				Dim teams = (From s In GetTeams(context)
							 Where teamIDs.Contains(s.TeamUID) AndAlso
								s.IsVacationTeam
							 ).ToList

				FillEmploymentTeamMemberInfo(context, teams, employmentID)

				Return teams
			End Using
		End Function

		Private Sub FillEmploymentTeamMemberInfo(context As HumanResources.Entities, teams As IEnumerable(Of Team), employmentId As Guid)
			' ToDictionary throws if the employment has two assignment rows for the same team.
			Dim teamMemberInfos = (From member In context.ADR_TeamZuordnungenSet
								   Where member.BeschäftigungUID = employmentId
								   Select member.TeamUID, member.Funktion).ToDictionary(Function(s) s.TeamUID, Function(s) s.Funktion)

			Dim memberFunction As String = Nothing

			For Each team In teams
				' Teams without an assignment row for this employment keep their membership fields
				' unchanged.
				If (teamMemberInfos.TryGetValue(team.TeamUID, memberFunction)) Then
					team.EmploymentIsMember = True
					team.EmploymentMemberFunction = memberFunction
				End If
			Next
		End Sub

	End Class
End Namespace
