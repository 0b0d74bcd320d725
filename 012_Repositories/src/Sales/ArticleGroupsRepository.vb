' Loads and saves article groups for one stock by reading rows of a sales-by-group entity set and
' mapping each row to an ArticleGroup. Reads open a fresh read-only context from the factory.
' Pending adds, changes and deletes are kept by the base class, and GetStockGroups merges them
' into the loaded list. SaveChanges writes those pending lists into a context the caller passes
' in, matching rows by import UID against Id. No commit is issued here.
Imports Lorvator
Imports Models.Sales
Imports Models.Sales.Repositories

Namespace Sales
	Public Class ArticleGroupsRepository
		Inherits RepositoryBase(Of ArticleGroup)
		Implements IArticleGroupsRepository

		''' <summary>
		''' Invoked once per read; each context it creates is disposed when the read ends.
		''' </summary>
		Private _contextFactory As Func(Of DataModels.HumanResources.Entities)

		Public Sub New(contextFactory As Func(Of DataModels.HumanResources.Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
			_contextFactory = contextFactory
		End Sub


		Public Overrides Sub Add(group As ArticleGroup) Implements IArticleGroupsRepository.Add
			MyBase.Add(group)
		End Sub

		Public Overrides Sub Delete(group As ArticleGroup) Implements IArticleGroupsRepository.Delete
			MyBase.Delete(group)
		End Sub

		Public Overrides Sub MarkAsChanged(group As ArticleGroup) Implements IArticleGroupsRepository.MarkAsChanged
			MyBase.MarkAsChanged(group)
		End Sub

		Public Overrides Sub ClearChanges() Implements IArticleGroupsRepository.ClearChanges
			MyBase.ClearChanges()
		End Sub


		Public Function GetStockGroups(stock As Integer) As IList(Of ArticleGroup) Implements IArticleGroupsRepository.GetStockGroups
			Dim result = GetMainGroups(Function(x) x.BestandId = stock)

			' Uses Id as the key, with an in-memory stock filter that mirrors the database query,
			' so pending local items are weighed against the loaded rows by the same rule.
			HandleLocalChanges(result, Function(x) x.Id, Function(x) x.Stock = stock)

			Return result
		End Function

		Private Function GetMainGroups(query As Linq.Expressions.Expression(Of Func(Of DataModels.HumanResources.ZeitraumUmsätzeWarengruppen, Boolean))) As List(Of ArticleGroup)
			' ToList in the shared overload materialises the rows before the Using block disposes
			' the context, so no deferred query outlives it.
			Using context As DataModels.HumanResources.Entities = _contextFactory()
				context.SetAsReadOnly()

				Return GetMainGroups(context, query)
			End Using
		End Function

		Private Shared Function GetMainGroups(context As DataModels.HumanResources.Entities, query As Linq.Expressions.Expression(Of Func(Of DataModels.HumanResources.ZeitraumUmsätzeWarengruppen, Boolean))) As List(Of ArticleGroup)
			Return _
				(From group In context.ZeitraumUmsätzeWarengruppenSet.Where(query)
				Select New ArticleGroup With {
					.ChangedAt = group.GeändertAm,
					.Id = group.ImportWarengruppeUID,
					.Name = group.Bezeichnung,
					.Number = group.WarengruppeId,
					.Shortname = group.Kürzel,
					.SortId = group.SortId,
					.Stock = group.BestandId}
				).ToList()
		End Function

		Public Overloads Sub SaveChanges(context As DataModels.HumanResources.Entities)
			' Runs adds, then changes, then deletes; an empty list skips its database work.
			If _added.Count > 0 Then SaveAdded(context)
			If _changed.Count > 0 Then SaveChanged(context)
			If _deleted.Count > 0 Then SaveDeleted(context)
		End Sub

		Private Sub SaveAdded(context As DataModels.HumanResources.Entities)
			' The projection is lazy and is only enumerated by AddRange; the group's Id becomes
			' the row's import UID.
			Dim groups = _added.Select(Function(group) New DataModels.HumanResources.ZeitraumUmsätzeWarengruppen With {
				.BestandId = group.Stock,
				.Bezeichnung = group.Name,
				.GeändertAm = group.ChangedAt,
				.WarengruppeId = group.Number,
				.ImportWarengruppeUID = group.Id,
				.Kürzel = group.Shortname,
				.SortId = group.SortId
			})

			context.ZeitraumUmsätzeWarengruppenSet.AddRange(groups)
		End Sub

		Private Sub SaveChanged(context As DataModels.HumanResources.Entities)
			Dim changedIds = _changed.Select(Function(x) x.Id)
			' ToDictionary throws if two rows share an import UID.
			Dim dbGroups = context.ZeitraumUmsätzeWarengruppenSet.Where(Function(x) changedIds.Contains(x.ImportWarengruppeUID)).ToDictionary(Function(x) x.ImportWarengruppeUID, Function(y) y)
			Dim dbGroup As DataModels.HumanResources.ZeitraumUmsätzeWarengruppen = Nothing

			For Each group In _changed
				' Changed groups that have no matching row are skipped silently, and the UID
				' itself is never rewritten.
				If dbGroups.TryGetValue(group.Id, dbGroup) Then
					dbGroup.BestandId = group.Stock
					dbGroup.Bezeichnung = group.Name
					dbGroup.GeändertAm = group.ChangedAt
					dbGroup.WarengruppeId = group.Number
					dbGroup.Kürzel = group.Shortname
					dbGroup.SortId = group.SortId
				End If
			Next
		End Sub

		Private Sub SaveDeleted(context As DataModels.HumanResources.Entities)
			Dim deletedIds = _deleted.Select(Function(x) x.Id)
			' Matching rows are loaded first, then removed; Ids with no row have no effect.
			context.ZeitraumUmsätzeWarengruppenSet.RemoveRange(context.ZeitraumUmsätzeWarengruppenSet.Where(Function(x) deletedIds.Contains(x.ImportWarengruppeUID)).ToList())
		End Sub

	End Class
End Namespace
