Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
	''' <summary>
	''' This class implements the repository for the items of contracts.
	''' </summary>
	Public Class ContractItemsRepository
		Implements IContractItemsRepository

#Region "Private fields"
		''' <summary>
		''' This delegate factory method returns a data context for contract computations.
		''' </summary>
		Private _contextFactory As Func(Of Entities)

		''' <summary>
		''' Here we collect items that will be saved later on.
		''' </summary>
		Private _changedItems As New HashSet(Of ContractItem)
		''' <summary>
		''' Deleted items are not removed at once but just indicated in a set awaiting commitment.
		''' </summary>
		Private _deletedItems As New HashSet(Of Guid)
		''' <summary>
		''' Holds new items not yet saved.
		''' </summary>
		Private _newItems As New HashSet(Of ContractItem)
#End Region

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
			_contextFactory = contextFactory
		End Sub

		''' <summary>
		''' This method adds an item to the repository.
		''' </summary>
		Public Sub Add(item As ContractItem) Implements IContractItemsRepository.Add
			If item Is Nothing OrElse _newItems.Contains(item) Then Return

			_newItems.Add(item)
		End Sub

		''' <summary>
		''' This method deletes the given item from the set of stored items.
		''' </summary>
		Public Sub Delete(item As ContractItem) Implements IContractItemsRepository.Delete
			If item Is Nothing Then Return
			If _newItems.Contains(item) Then
				_newItems.Remove(item)
			Else
				' Only stored items need a deletion; an unsaved new item is simply forgotten.
				_deletedItems.Add(item.ItemUID)
			End If
			' The item is dropped from the changed set so that no update is written for it.
			_changedItems.Remove(item)
		End Sub

		''' <summary>
		''' This method marks the given item as changed and thus returns it when retrieving a changed or a new item.
		''' </summary>
		Public Sub MarkAsChanged(item As ContractItem) Implements IContractItemsRepository.MarkAsChanged
			If item Is Nothing OrElse _changedItems.Contains(item) Then Return
			_changedItems.Add(item)
		End Sub

		''' <summary>
		''' This method returns the item with the supplied ItemUID.
		''' </summary>
		''' <param name="id">ItemUID of the retrieved item.</param>
		''' <returns>Item from contract or nothing, if it couldn't be found.</returns>
		Function GetItem(id As Guid) As ContractItem Implements IContractItemsRepository.GetItem
			' A pending in-memory item takes precedence over the stored row with the same ItemUID.
			Dim item = (
				From i In _changedItems.Union(_newItems)
				Where i.ItemUID = id
			).FirstOrDefault()
			If item Is Nothing AndAlso Not _deletedItems.Contains(id) Then
				Using context = _contextFactory()
					item = GetItems(context) _
						.FirstOrDefault(Function(x) x.ItemUID = id)
				End Using
			End If

			Return item
		End Function

		''' <summary>
		''' This method retrieves all objects of the supplied contract articles.
		''' </summary>
		Function GetItemsInContracts(contractIds As IEnumerable(Of Guid)) As IEnumerable(Of ContractItem) Implements IContractItemsRepository.GetItemsInContracts
			If contractIds Is Nothing Then Return {}
			Using context = _contextFactory()
				context.SetAsReadOnly
				' Stored rows that have a pending change or deletion are dropped so that the
				' in-memory version, or nothing, takes their place.
				Dim changedButUnsavedIds = _changedItems.Select(Function(x) x.ItemUID).Union(_deletedItems)
				' All joined rows are loaded before filtering; the unions and the final filter
				' then run in memory when the caller enumerates, using the pending sets as they
				' are at that moment.
				Return (
					GetItems(context).ToList().
						Where(
							Function(x) _
								Not changedButUnsavedIds.Contains(x.ItemUID) AndAlso
								contractIds.Contains(x.ContractUID)
						)
				).Union(_changedItems).Union(_newItems).
						Where(Function(x) Not _deletedItems.Contains(x.ItemUID) AndAlso contractIds.Contains(x.ContractUID))
			End Using
		End Function

		''' <summary>
		''' This method returns all items.
		''' </summary>
		Private Function GetItems(context As Entities) As IQueryable(Of ContractItem)
			' PriceTotal is gross price times amount, e.g. 12.50 × 4 = 50.00.
			Return (
				From x In context.VertragsobjekteSet
					 Join y In context.FST_VertragsartikelSet
					 On x.ArtikelUID Equals y.ArtikelUID
				Select (
					New ContractItem With
						{
							.Amount = x.Anzahl,
							.ArticleColor = y.Farbe,
							.ArticleDefaultPrice = y.StandardBetragBrutto,
							.ArticleName = y.Bezeichnung,
							.ArticleUID = y.ArtikelUID,
							.BookingAccount = y.FibuKonto,
							.ContractUID = x.VertragUID,
							.ItemUID = x.VertragsObjektUID,
							.Price = x.BetragBrutto,
							.PriceTotal = x.BetragBrutto * x.Anzahl,
							.SalesAccount = y.Erlöskonto,
							.ValidFrom = x.GültigAb,
							.ValidTo = x.GültigBis
						}
				)
			)
		End Function

		''' <summary>
		''' This method deletes all changes; it should be called, if the client don't wants to save the changes.
		''' </summary>
		Public Sub ClearChanges() Implements IContractItemsRepository.ClearChanges
			_changedItems.Clear()
			_deletedItems.Clear()
			_newItems.Clear()
		End Sub

		''' <summary>
		''' This method saves the changes.
		''' </summary>
		Public Sub SaveChanges() Implements IContractItemsRepository.SaveChanges
			' The pending sets are cleared only after context.SaveChanges returns, so a failed
			' save leaves every change queued for another attempt or for ClearChanges.
			Using context = _contextFactory()
				' An explicitly opened connection stays open for the whole context, so all queries
				' and the final save use one connection.
				context.Database.Connection.Open
				SaveChanges(context)
				context.SaveChanges()
				ClearChanges()
			End Using
		End Sub

		Public Sub SaveChanges(context As Entities)
			' Changed items are updated first, then deletions are removed and new items added, all
			' on the same context and committed by the caller's single SaveChanges.
			If _changedItems.Count > 0 Then SaveChangedItems(context)
			If _deletedItems.Count > 0 Then SaveDeletedItems(context)
			If _newItems.Count > 0 Then SaveNewItems(context)
		End Sub

		''' <summary>
		''' This method saves all changed items to the database.
		''' </summary>
		Private Sub SaveChangedItems(context As Entities)
			' New items have no stored row to update, and deleted items are about to be removed,
			' so both are skipped here.
			Dim changedObjects = (
				From x In _changedItems.Except(_newItems).
					 Where(Function(x) Not _deletedItems.Contains(x.ItemUID))).ToList()
			Dim changedIds = changedObjects.Select(Function(x) x.ItemUID)
			Dim contractItems = (
				From x In context.VertragsobjekteSet
				Where changedIds.Contains(x.VertragsObjektUID)
				).ToList()
			For Each item In changedObjects
				Dim dto = contractItems.FirstOrDefault(Function(x) x.VertragsObjektUID = item.ItemUID)
				dto.Anzahl = item.Amount
				dto.BetragBrutto = item.Price
				dto.BetragMwSt = 19
				' Net is gross divided by 1.19, rounded to two places; a price of 100 gives
				' 84.03.
				dto.BetragNetto = CSng(Math.Round(item.Price / 1.19, 2))
				dto.GültigAb = item.ValidFrom
				dto.GültigBis = item.ValidTo
			Next
		End Sub

		''' <summary>
		''' This method deletes all deleted items from the database.
		''' </summary>
		Private Sub SaveDeletedItems(context As Entities)
			Dim deletedObjects = (
				From o In context.VertragsobjekteSet
				Where _deletedItems.Contains(o.VertragsObjektUID)
			).ToList()
			context.VertragsobjekteSet.RemoveRange(deletedObjects)
		End Sub

		''' <summary>
		''' This method saves all new items.
		''' </summary>
		Private Sub SaveNewItems(context As Entities)
			Dim objects = _newItems.Select(
				Function(x) _
					New Vertragsobjekte With
						{
							.Anzahl = x.Amount,
							.ArtikelUID = x.ArticleUID,
							.BetragBrutto = CSng(Math.Round(CDbl(x.Price), 2)),
							.BetragMwSt = 19,
							.BetragNetto = CSng(Math.Round(x.Price / 1.19, 2)),
							.GültigAb = x.ValidFrom,
							.GültigBis = x.ValidTo,
							.VertragsObjektUID = x.ItemUID,
							.VertragUID = x.ContractUID
						}
			)
			context.VertragsobjekteSet.AddRange(objects)
		End Sub
	End Class
End Namespace
