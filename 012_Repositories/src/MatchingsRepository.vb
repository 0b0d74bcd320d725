' Keeps cashbook matchings in memory and writes them to the data context, mapping the Matching
' model to and from the KassenbuchMatchings entity field by field. Add, Delete and MarkAsChanged
' pass straight to the base class, whose _added, _changed and _deleted lists SaveChanges later
' turns into inserts, updates and removals. Reads open their own context through the factory and
' then pass the loaded list to HandleLocalChanges, together with the same filter written against
' the model.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums.Cashbook
Imports HumanResourcesEnums.Cashbook.Matchings
Imports Models
Imports Models.Cashbook

Public Class MatchingsRepository
	Inherits RepositoryBase(Of Models.Cashbook.Matching)
	Implements IMatchingsRepository

	''' <summary>
	''' Used only by reads. Each read creates its own context and disposes of it when the read is
	''' done.
	''' </summary>
	Private ReadOnly _contextFactory As Func(Of Entities)

	Public Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then
			Throw New ArgumentNullException("contextFactory")
		End If
		_contextFactory = contextFactory
	End Sub

	Public Overrides Sub Add(matching As Matching) Implements IMatchingsRepository.Add
		MyBase.Add(matching)
	End Sub

	Public Overrides Sub Delete(matching As Matching) Implements IMatchingsRepository.Delete
		MyBase.Delete(matching)
	End Sub

	Public Overrides Sub MarkAsChanged(matching As Matching) Implements IMatchingsRepository.MarkAsChanged
		MyBase.MarkAsChanged(matching)
	End Sub

	Public Overrides Sub ClearChanges() Implements IMatchingsRepository.ClearChanges
		MyBase.ClearChanges()
	End Sub

	''' <summary>
	''' Works on a context the caller supplies and does not commit it, so the caller must still save
	''' the context. Empty lists are skipped, so no query runs for them.
	''' </summary>
	Public Sub SaveChanges(context As Entities)
		If _added.Count > 0 Then
			SaveAdded(context)
		End If

		If _changed.Count > 0 Then
			SaveChanged(context)
		End If

		If _deleted.Count > 0 Then
			SaveDeleted(context)
		End If
	End Sub

	Private Sub SaveAdded(context As Entities)
		' Id is copied into MatchingUID, so an added model and its row share one key. Later
		' changes and deletes find the row by that key.
		context.KassenbuchMatchingsSet.AddRange(_added.Select(Function(matching) New KassenbuchMatchings With {
										.MatchingUID = matching.Id,
										.GeldkontoUID = matching.MoneyAccountId,
										.Bezeichnung = matching.Name,
										.ZielkostenstelleUID = matching.TargetCostCenterId,
										.KontoOperator = matching.AccountOperator,
										.KontoGruppeUID = matching.AccountGroupId,
										.KontoKategorieUID = matching.AccountCategoryId,
										.GruppeOperator = matching.GroupOperator,
										.KategorieOperator = matching.CategoryOperator,
										.Kontonummer1 = matching.Accountnumber1,
										.Kontonummer2 = matching.Accountnumber2,
										.Faktor = matching.Factor
								}))
	End Sub

	Private Sub SaveChanged(context As Entities)
		Dim matchingsIds As IEnumerable(Of Guid) = _changed.Select(Function(x) x.Id)
		' A single query loads every affected row, keyed by MatchingUID. The rows are tracked, so
		' the assignments below become updates on the context.
		Dim matchings = context.KassenbuchMatchingsSet.Where(Function(x) matchingsIds.Contains(x.MatchingUID)).ToDictionary(Function(x) x.MatchingUID, Function(x) x)
		Dim existing As KassenbuchMatchings = Nothing

		For Each changed As Matching In _changed
			' A pending change with no row in the database is skipped without an error.
			If matchings.TryGetValue(changed.Id, existing) Then
				existing.Bezeichnung = changed.Name
				existing.Faktor = changed.Factor
				existing.GeldkontoUID = changed.MoneyAccountId
				existing.GruppeOperator = changed.GroupOperator
				existing.KategorieOperator = changed.CategoryOperator
				existing.KontoGruppeUID = changed.AccountGroupId
				existing.KontoKategorieUID = changed.AccountCategoryId
				existing.Kontonummer1 = changed.Accountnumber1
				existing.Kontonummer2 = changed.Accountnumber2
				existing.KontoOperator = changed.AccountOperator
				existing.ZielkostenstelleUID = changed.TargetCostCenterId
			End If
		Next
	End Sub

	Private Sub SaveDeleted(context As Entities)
		' The ids are copied into a list before the query uses them. The matching rows are then
		' loaded and removed in one call.
		Dim matchingsIds = _deleted.Select(Function(x) x.Id).ToList()
		context.KassenbuchMatchingsSet.RemoveRange(context.KassenbuchMatchingsSet.Where(Function(x) matchingsIds.Contains(x.MatchingUID)).ToList())
	End Sub

	Public Async Function GetMoneyAccountMatchingsAsync(accountId As Guid) As Task(Of IList(Of Matching)) Implements IMatchingsRepository.GetMoneyAccountMatchingsAsync
		Dim result As List(Of Matching) = Await GetMatchingsAsync(Function(x) x.GeldkontoUID = accountId).ConfigureAwait(False)
		HandleLocalChanges(result, Function(x) x.Id, Function(x) x.MoneyAccountId = accountId)
		Return result
	End Function

	Public Async Function GetMoneyAccountMatchingsAsync(accountIds As IEnumerable(Of Guid)) As Task(Of IList(Of Matching)) Implements IMatchingsRepository.GetMoneyAccountMatchingsAsync
		' For a null or empty input, an empty list comes back and no context is opened. Any other
		' input is enumerated up to three times: for the count, in the query, and in the local
		' filter.
		If accountIds Is Nothing OrElse accountIds.Count = 0 Then
			Return New List(Of Matching)()
		End If

		Dim result As List(Of Matching) = Await GetMatchingsAsync(Function(x) accountIds.Contains(x.GeldkontoUID)).ConfigureAwait(False)
		HandleLocalChanges(result, Function(x) x.Id, Function(x) accountIds.Contains(x.MoneyAccountId))
		Return result
	End Function

	Private Async Function GetMatchingsAsync(query As Expression(Of Func(Of KassenbuchMatchings, Boolean))) As Task(Of List(Of Matching))
		' The Await sits inside Using, so the context is disposed only after the list has been
		' loaded.
		Using context = _contextFactory()
			Return Await GetMatchingsAsync(context, query).ConfigureAwait(False)
		End Using
	End Function

	Private Async Function GetMatchingsAsync(context As Entities, query As Expression(Of Func(Of KassenbuchMatchings, Boolean))) _
	As Task(Of List(Of Matching))
		' The projection runs in the database query. Because the result type is not an entity, the
		' returned models are not tracked by the context.
		Return Await (From matching In context.KassenbuchMatchingsSet.Where(query)
						Select New Matching() With {
					.AccountCategoryId = matching.KontoKategorieUID,
					.AccountGroupId = matching.KontoGruppeUID,
					.Accountnumber1 = matching.Kontonummer1,
					.Accountnumber2 = matching.Kontonummer2,
					.AccountOperator = matching.KontoOperator,
					.CategoryOperator = matching.KategorieOperator,
					.Factor = matching.Faktor,
					.GroupOperator = matching.GruppeOperator,
					.Id = matching.MatchingUID,
					.MoneyAccountId = matching.GeldkontoUID,
					.Name = matching.Bezeichnung,
					.TargetCostCenterId = matching.ZielkostenstelleUID
				}).ToListAsync().ConfigureAwait(False)
	End Function

End Class
