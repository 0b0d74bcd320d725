' Buffers tree list item edits in memory, writes them to the SimpleListItemsSet table in one
' batch, and reads back the items of one or several lists. Add, Delete and MarkAsChanged only fill
' three pending sets: new items, changed items and deleted ids. Nothing reaches the database until
' a SaveChanges overload runs. The parameterless SaveChanges creates its own context, applies the
' pending sets, commits, then clears them; the overloads taking a context only stage the writes in
' that context. Each read uses a fresh read-only context and materializes the rows before the
' context is disposed.
Imports Models.TreeLists
Imports Lorvator.DataModels.HumanResources

Namespace TreeLists
	<RepositoryComponent>
	Partial Public Class TreeListItemRepository
		Implements ITreeListItemRepository, IDataComponent

		''' <summary>
		''' Creates an Entities context; each save or read invokes it once and disposes the result.
		''' </summary>
		Private _contextFactory As Func(Of Entities)
		''' <summary>
		''' Membership in the pending sets follows TreeListItem's own equality.
		''' </summary>
		Private _newItems As HashSet(Of TreeListItem) = New HashSet(Of TreeListItem)
		Private _changedItems As HashSet(Of TreeListItem) = New HashSet(Of TreeListItem)
		''' <summary>
		''' Deletes are tracked by ItemUID only, because rows are removed by id.
		''' </summary>
		Private _deletedItems As HashSet(Of Guid) = New HashSet(Of Guid)


		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			_contextFactory = contextFactory
		End Sub

		Public Sub Add(item As TreeListItem) Implements ITreeListItemRepository.Add
			' Nothing and items already pending as new are ignored.
			If item Is Nothing OrElse _newItems.Contains(item) Then
				Return
			End If

			_newItems.Add(item)
		End Sub

		Public Sub Delete(item As TreeListItem) Implements ITreeListItemRepository.Delete
			If item Is Nothing Then
				Return
			End If

			' An item still pending as new was never stored, so deleting it only drops the pending
			' insert.
			If _newItems.Contains(item) Then
				_newItems.Remove(item)

				Return
			End If

			_deletedItems.Add(item.ItemUID)

			' A stored item that is deleted must not also be updated, so its pending change is
			' dropped.
			If _changedItems.Contains(item) Then
				_changedItems.Remove(item)
			End If
		End Sub

		Public Sub MarkAsChanged(item As TreeListItem) Implements ITreeListItemRepository.MarkAsChanged
			' New items are inserted with their current values anyway, so they are not tracked as
			' changed as well.
			If item Is Nothing OrElse _newItems.Contains(item) OrElse _changedItems.Contains(item) Then
				Return
			End If

			_changedItems.Add(item)
		End Sub

		Public Sub ClearChanges() Implements ITreeListItemRepository.ClearChanges, Models.IRepository.ClearChanges
			_newItems.Clear()
			_changedItems.Clear()
			_deletedItems.Clear()
		End Sub

		Public Sub SaveChanges() Implements ITreeListItemRepository.SaveChanges, Models.IRepository.SaveChanges
			Using entitiesContext As Entities = _contextFactory.Invoke()
				entitiesContext.Database.Connection.Open()

				SaveChanges(entitiesContext)

				entitiesContext.SaveChanges()
				' The pending sets are cleared only after the commit returns; if a write throws,
				' they stay filled and the save can be repeated.
				ClearChanges()
			End Using
		End Sub

		''' <summary>
		''' Stages the writes in the shared context without committing it and without clearing the
		''' pending sets.
		''' </summary>
		Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
			SaveChanges(context.EntitiesContext)
		End Sub

		''' <summary>
		''' Writes updates first, then deletes, then inserts; each step is skipped when its set is
		''' empty, so a repository with no pending changes issues no queries.
		''' </summary>
		Public Sub SaveChanges(context As Entities)
			If _changedItems.Count > 0 Then SaveChangedItems(context)
			If _deletedItems.Count > 0 Then SaveDeletedItems(context)
			If _newItems.Count > 0 Then SaveNewItems(context)
		End Sub

		Private Sub SaveNewItems(context As Entities)
			' Each pending item becomes a new row; a Nothing LinkUID is stored as Guid.Empty, and
			' a Guid.Empty ParentItemUID is stored as Nothing, meaning no parent.
			context.SimpleListItemsSet.AddRange(_newItems.Select(Function(x) New SimpleListItems With {
				.Anzahl = x.Count,
				.AnzahlPlan = x.CountPlan,
				.AssistentUID = x.AssistentUID,
				.BearbeiterUID = x.EditorUID,
				.Bezeichnung = x.Titel,
				.EintragUID = x.ItemUID,
				.ErstelltAm = If(x.CreationDate = Nothing, Date.Now, x.CreationDate),
				.ErstelltVonUID = x.CreatorUID,
				.Farbe = x.Color,
				.GruppeUID = x.GroupUID,
				.IstFavorit = CType(x.Favorite, Integer),
				.IstVorlage = CType(x.Template, Integer),
				.KategorieUID = x.CategoryUID,
				.LinkTyp = CType(x.LinkTyp, Integer),
				.LinkUID = If(x.LinkUID Is Nothing, Guid.Empty, x.LinkUID),
				.Markierung = x.Mark,
				.Notiz = x.Note,
				.ParentUID = If(x.ParentItemUID = Guid.Empty, Nothing, x.ParentItemUID),
				.PartnerUID = x.PartnerUID,
				.PreisIst = x.Price,
				.PreisPlan = x.PricePlan,
				.Priorität = CType(x.Priority, Integer),
				.RootUID = x.RootItemUID,
				.SimpleListUID = x.TreeListUID,
				.Sort = x.SortId,
				.Status = CType(x.State, Integer),
				.TypUID = x.TypeUID,
				.ErledigtVonUID = If(.ErledigtVonUID Is Nothing, Guid.Empty, .ErledigtVonUID)
			}))
		End Sub

		Private Sub SaveChangedItems(context As Entities)
			' Deferred; its Contains in the query below becomes a filter on EintragUID.
			Dim modifiedItemIds = _changedItems.Select(Function(s) s.ItemUID)

			' load modified items as a dictionary with item id as key
			Dim existingItems = context.SimpleListItemsSet _
				.Where(Function(s) modifiedItemIds.Contains(s.EintragUID)) _
				.ToDictionary(Function(s) s.EintragUID, Function(s) s)

			Dim item As SimpleListItems = Nothing

			For Each treeListItem In _changedItems
				' Items whose row no longer exists are skipped without error; the loaded rows are
				' tracked by the context, so these assignments become updates when the context is
				' saved.
				If existingItems.TryGetValue(treeListItem.ItemUID, item) Then
					item.Anzahl = treeListItem.Count
					item.AnzahlPlan = treeListItem.CountPlan
					item.AssistentUID = treeListItem.AssistentUID
					item.BearbeiterUID = treeListItem.EditorUID
					item.Bezeichnung = treeListItem.Titel
					item.EintragUID = treeListItem.ItemUID
					item.Farbe = treeListItem.Color
					item.GruppeUID = treeListItem.GroupUID
					item.IstFavorit = CType(treeListItem.Favorite, Integer)
					item.IstVorlage = CType(treeListItem.Template, Integer)
					item.KategorieUID = treeListItem.CategoryUID
					item.LinkTyp = CType(treeListItem.LinkTyp, Integer)
					item.LinkUID = If(treeListItem.LinkUID Is Nothing, Guid.Empty, treeListItem.LinkUID)
					item.Markierung = treeListItem.Mark
					item.Notiz = treeListItem.Note
					item.ParentUID = If(treeListItem.ParentItemUID = Guid.Empty, Nothing, treeListItem.ParentItemUID)
					item.PartnerUID = treeListItem.PartnerUID
					item.PreisIst = treeListItem.Price
					item.PreisPlan = treeListItem.PricePlan
					item.Priorität = CType(treeListItem.Priority, Integer)
					item.RootUID = treeListItem.RootItemUID
					item.SimpleListUID = treeListItem.TreeListUID
					item.Sort = treeListItem.SortId
					item.Status = CType(treeListItem.State, Integer)
					item.TypUID = treeListItem.TypeUID
					' A null ErledigtVonUID on the stored row becomes Guid.Empty; any existing
					' value is kept.
					item.ErledigtVonUID = If(item.ErledigtVonUID Is Nothing, Guid.Empty, item.ErledigtVonUID)
				End If
			Next
		End Sub

		Private Sub SaveDeletedItems(context As Entities)
			' Only ids that still have a row are removed; unknown ids are ignored.
			context.SimpleListItemsSet.RemoveRange(context.SimpleListItemsSet.Where(Function(s) _deletedItems.Contains(s.EintragUID)))
		End Sub

		''' <summary>
		''' The stored items, the reverse of SaveNewItems; the query runs when the caller enumerates it.
		''' </summary>
		Private Shared Function GetItems(context As Entities) As IQueryable(Of TreeListItem)
			' Priority, Mark, Template, Favorite, State and LinkTyp are cast back from the integer
			' columns written by the save methods; ParentUID and LinkUID are returned as stored.
			Return context.SimpleListItemsSet.Select(Function(x) New TreeListItem With {
				.ItemUID = x.EintragUID, .TreeListUID = x.SimpleListUID, .RootItemUID = x.RootUID, .ParentItemUID = x.ParentUID,
				.SortId = x.Sort, .Titel = x.Bezeichnung, .Color = x.Farbe, .Note = x.Notiz, .Count = x.Anzahl, .CountPlan = x.AnzahlPlan,
				.Price = x.PreisIst, .PricePlan = x.PreisPlan, .EditorUID = x.BearbeiterUID, .AssistentUID = x.AssistentUID,
				.CreatorUID = x.ErstelltVonUID, .CreationDate = x.ErstelltAm, .TypeUID = x.TypUID,
				.Priority = CType(x.Priorität, HumanResourcesEnums.TreeListItemPrioritäten), .Mark = CType(x.Markierung, HumanResourcesEnums.TreeListMarkierungen),
				.Template = CType(x.IstVorlage, HumanResourcesEnums.TreeListVorlage), .Favorite = CType(x.IstFavorit, HumanResourcesEnums.TreeListItemFavorit),
				.State = CType(x.Status, HumanResourcesEnums.TreeListItemState), .LinkTyp = CType(x.LinkTyp, HumanResourcesEnums.TreeListLinkTyp), .LinkUID = x.LinkUID,
				.PartnerUID = x.PartnerUID, .CategoryUID = x.KategorieUID, .GroupUID = x.GruppeUID})
		End Function

		Public Function GetListItems(listId As Guid) As IEnumerable(Of TreeListItem) Implements ITreeListItemRepository.GetListItems
			Using entitiesContext As Entities = _contextFactory.Invoke()
				' The context is only read from here, so it is set read-only before querying.
				entitiesContext.SetAsReadOnly()

				entitiesContext.Database.Connection.Open()

				' ToList runs the query before the Using block disposes the context; returning the
				' deferred query would fail when enumerated afterwards. Rows without a
				' SimpleListUID never match.
				Return GetItems(entitiesContext) _
					.Where(Function(s) s.TreeListUID.HasValue AndAlso s.TreeListUID.Value = listId) _
					.ToList()
			End Using
		End Function

		Public Function GetListsItems(listIds As IEnumerable(Of Guid)) As IEnumerable(Of TreeListItem) Implements ITreeListItemRepository.GetListsItems
			' Nothing or an empty sequence returns an empty array without creating a context.
			If listIds Is Nothing OrElse listIds.Count = 0 Then
				Return New TreeListItem() {}
			End If

			Using entitiesContext As Entities = _contextFactory.Invoke()
				entitiesContext.SetAsReadOnly()

				entitiesContext.Database.Connection.Open()

				' The Contains on listIds is part of the query filter, so all requested lists are
				' read with a single query.
				Return GetItems(entitiesContext) _
					.Where(Function(s) s.TreeListUID.HasValue AndAlso listIds.Contains(s.TreeListUID.Value)) _
					.ToList()
			End Using
		End Function

	End Class
End Namespace
