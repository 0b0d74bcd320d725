' Keeps pending additions, edits and deletions of customer visibility records in memory and merges
' them into every read until they are written to the database. Reads build Visibility objects from
' the stored rows, drop any row whose id is pending deletion or change, then append the pending
' in-memory versions. SaveChanges stages edits, then deletions, then inserts on one context and
' commits them, while ClearChanges empties the three pending sets; saving does not empty them.
' Each read and each save opens its own context from the factory.
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.CustomerManagement
Imports ExtensionMethods

Namespace CustomerManagement
	Public Class CustomerVisibilitiesRepository
		Implements ICustomerVisibilitiesRepository

		Private ReadOnly _contextFactory As Func(Of Entities)
		''' <summary>
		''' Changed and new items are tracked by instance, so membership follows the Visibility
		''' type's own equality.
		''' </summary>
		Private ReadOnly _changedVisibilities As New HashSet(Of Visibility)
		''' <summary>
		''' Deletions are kept only as ids, so they are matched by VisibilityUID rather than by
		''' instance.
		''' </summary>
		Private ReadOnly _deletedVisibilities As New HashSet(Of Guid)
		Private ReadOnly _newVisibilities As New HashSet(Of Visibility)

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
			_contextFactory = contextFactory
		End Sub

		Public Sub Add(visibility As Visibility) Implements ICustomerVisibilitiesRepository.Add
			If visibility Is Nothing Then Return
			If _newVisibilities.Contains(visibility) Then Return
			_newVisibilities.Add(visibility)
		End Sub

		Public Sub Delete(visibility As Visibility) Implements ICustomerVisibilitiesRepository.Delete
			If visibility Is Nothing Then Return
			' Deleting an item that exists only as a pending addition cancels the addition without
			' queueing a database delete. Otherwise its id is queued for removal. In both cases
			' any pending edit is dropped.
			If _newVisibilities.Contains(visibility) Then _newVisibilities.Remove(visibility) Else _deletedVisibilities.Add(visibility.VisibilityUID)
			_changedVisibilities.Remove(visibility)
		End Sub

		Public Sub MarkAsChanged(visibility As Visibility) Implements ICustomerVisibilitiesRepository.MarkAsChanged
			If visibility Is Nothing Then Return
			If _changedVisibilities.Contains(visibility) Then Return
			_changedVisibilities.Add(visibility)
		End Sub

		Public Function GetVisibleCustomerIds(
			businesses As IEnumerable(Of Guid),
			departments As IEnumerable(Of Guid)
			) As IEnumerable(Of Guid) Implements ICustomerVisibilitiesRepository.GetVisibleCustomerIds
			Using context = _contextFactory.Invoke
				context.SetAsReadOnly
				' With nothing pending, the filter runs entirely against the database; otherwise
				' the result must be merged with the in-memory changes.
				If _changedVisibilities.Count > 0 OrElse _deletedVisibilities.Count > 0 OrElse _newVisibilities.Count > 0 Then
					Return GetCustomerIdsWithCache(context, businesses, departments)
				Else
					' Guid.Empty acts as a wildcard. For example, a row with an empty FactoryUID
					' and DepartmentUID D is returned whenever D is in departments, whatever the
					' businesses are.
					Return (From vis In GetVisibilities(context) _
							Where (vis.FactoryUID = Guid.Empty OrElse businesses.Contains(vis.FactoryUID)) _
							AndAlso (vis.DepartmentUID = Guid.Empty OrElse departments.Contains(vis.DepartmentUID)) _
							Select vis.ObjectUID).ToList
				End If
			End Using
		End Function

		Private Function GetCustomerIdsWithCache(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As IEnumerable(Of Guid)
			' Changed items are excluded from the database result by id along with deleted ones,
			' so their stored version is replaced by the in-memory version appended below.
			Dim deletedVisibilities As IEnumerable(Of Guid) = _changedVisibilities.Select(Function(x) x.VisibilityUID).Union(_deletedVisibilities)
			Dim customerIds As List(Of Guid) = (From vis In GetVisibilities(context) _
									Where (vis.FactoryUID = Guid.Empty OrElse businesses.Contains(vis.FactoryUID)) _
									AndAlso (vis.DepartmentUID = Guid.Empty OrElse departments.Contains(vis.DepartmentUID)) _
									AndAlso Not deletedVisibilities.Contains(vis.VisibilityUID) _
									Select vis.ObjectUID).ToList
			If _newVisibilities.Count > 0 OrElse _changedVisibilities.Count > 0 Then
				' The result is not deduplicated: a customer matched by several visibilities
				' appears once per match.
				Dim addedCustomerIds As IEnumerable(Of Guid) = _
					(From vis In _newVisibilities.Union(_changedVisibilities) _
						Where Not _deletedVisibilities.Contains(vis.VisibilityUID) _
						AndAlso (vis.FactoryUID = Guid.Empty OrElse businesses.Contains(vis.FactoryUID)) _
						AndAlso (vis.DepartmentUID = Guid.Empty OrElse departments.Contains(vis.DepartmentUID)) _
						Select vis.ObjectUID)
				customerIds.AddRange(addedCustomerIds)
			End If
			Return customerIds
		End Function

		Public Function GetVisibilities(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Visibility) Implements ICustomerVisibilitiesRepository.GetVisibilities
			If customerIds Is Nothing Then
				Return {}
			Else
				Using context = _contextFactory.Invoke
					context.SetAsReadOnly
					Dim deletedVisibilities As IEnumerable(Of Guid) = _changedVisibilities.Select(Function(x) x.VisibilityUID).Union(_deletedVisibilities)
					' Stored rows for changed or deleted ids are left out, so each edited
					' visibility appears once, in its in-memory form.
					Dim visibilities As List(Of Visibility) = (From vis In GetVisibilities(context) _
													  Where customerIds.Contains(vis.ObjectUID) _
													  AndAlso Not deletedVisibilities.Contains(vis.VisibilityUID)).ToList
					' Only the in-memory additions are sorted, by factory name then department
					' name, and they follow the database rows.
					Dim addedVisibilities As IOrderedEnumerable(Of Visibility) = _
						(From vis In _newVisibilities.Union(_changedVisibilities) _
							Where Not _deletedVisibilities.Contains(vis.VisibilityUID) _
							AndAlso customerIds.Contains(vis.ObjectUID) _
							Order By vis.FactoryName Ascending, vis.DepartmentName Ascending)
					visibilities.AddRange(addedVisibilities)
					Return visibilities
				End Using
			End If
		End Function

		''' <summary>
		''' Because these are inner joins, a visibility whose business or department row is missing
		''' is never returned.
		''' </summary>
		Private Function GetVisibilities(context As Entities) As IQueryable(Of Visibility)
			Return From vis In context.KundensichtbarkeitenSet _
					Join bus In context.FST_BetriebeSet On vis.BetriebUID Equals bus.BetriebUID _
					Join dep In context.FST_AbteilungenSet On vis.AbteilungUID Equals dep.AbteilungUID _
					Select New Visibility() With {
						.DepartmentColor = dep.Farbe,
						.DepartmentName = dep.Bezeichnung,
						.DepartmentUID = vis.AbteilungUID,
						.FactoryColor = bus.Farbe,
						.FactoryName = bus.Bezeichnung,
						.FactoryUID = vis.BetriebUID,
						.ObjectUID = vis.KundeUID,
						.VisibilityUID = vis.SichtbarkeitUID
						}
		End Function

		Public Sub ClearChanges() Implements ICustomerVisibilitiesRepository.ClearChanges
			_changedVisibilities.Clear()
			_deletedVisibilities.Clear()
			_newVisibilities.Clear()
		End Sub

		Public Sub SaveChanges() Implements ICustomerVisibilitiesRepository.SaveChanges
			Using context = _contextFactory.Invoke
				context.Database.Connection.Open
				SaveChanges(context)
				context.SaveChanges
				context.SaveChanges
			End Using
		End Sub

		''' <summary>
		''' Only stages the pending changes on the given context. The caller must commit them, and
		''' the pending sets stay filled.
		''' </summary>
		Public Sub SaveChanges(context As Entities)
			If _changedVisibilities.Count > 0 Then SaveChangedVisibilities(context)
			If _deletedVisibilities.Count > 0 Then SaveDeletedVisibilities(context)
			If _newVisibilities.Count > 0 Then SaveNewVisibilities(context)
		End Sub

		Private Sub SaveChangedVisibilities(context As Entities)
			' Items that are also new or deleted are skipped because the insert or delete covers
			' them. For example, an added-then-changed visibility is written once by
			' SaveNewVisibilities with its current values.
			Dim visUIDs As IEnumerable(Of Guid) = (From x In _changedVisibilities.Except(_newVisibilities) Where Not _deletedVisibilities.Contains(x.VisibilityUID) Select x.VisibilityUID)
			Dim currentChangedVisibilities As List(Of Kundensichtbarkeiten) =
				(From x In context.KundensichtbarkeitenSet Where visUIDs.Contains(x.SichtbarkeitUID)).ToList
			For Each visibility In _changedVisibilities
				Dim currentChangedVisibility As Kundensichtbarkeiten = currentChangedVisibilities.FirstOrDefault(Function(x) x.SichtbarkeitUID = visibility.VisibilityUID)
				' Skipped items and ids with no stored row find no match and are left alone.
				If currentChangedVisibility Is Nothing Then Continue For
				currentChangedVisibility.AbteilungUID = visibility.DepartmentUID
				currentChangedVisibility.BetriebUID = visibility.FactoryUID
				currentChangedVisibility.KundeUID = visibility.ObjectUID
			Next
		End Sub

		Private Sub SaveDeletedVisibilities(context As Entities)
			' Ids that have no stored row remove nothing.
			context.KundensichtbarkeitenSet.RemoveRange(
				(From x In context.KundensichtbarkeitenSet Where _deletedVisibilities.Contains(x.SichtbarkeitUID)).ToList)
		End Sub

		Private Sub SaveNewVisibilities(context As Entities)
			' Only keys are stored. Names and colors come from the joined business and department
			' rows when the visibility is read.
			Dim addedVisibilities As List(Of Kundensichtbarkeiten) =
				(From x In _newVisibilities Select New Kundensichtbarkeiten() With {
					.AbteilungUID = x.DepartmentUID,
					.BetriebUID = x.FactoryUID,
					.KundeUID = x.ObjectUID,
					.SichtbarkeitUID = x.VisibilityUID}).ToList
			context.KundensichtbarkeitenSet.AddRange(addedVisibilities)
		End Sub

	End Class
End Namespace
