' Reads settlement-model end-value calculations from the database and stages pending inserts,
' updates and deletes back into it. Reads open a short-lived context from the injected factory,
' filter rows by model id, map them to EndValueCalculation objects, then merge in pending local
' changes. Writes use a context supplied by the caller and take their work from the inherited
' _added, _changed and _deleted lists. SaveChanges only stages this work on the context, so the
' caller must still commit it.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator
Imports Lorvator.DataModels.HumanResources
Imports Models.Settlements
Imports StringMethods

Namespace Settlements
	Public Class EndValueCalculationsRepository
		Inherits RepositoryBase(Of EndValueCalculation)
		Implements IEndValueCalculationsRepository

		Private _contextFactory As Func(Of Entities)

		''' <summary>
		''' A zero-length array, because its upper bound is -1. It is shared across calls and is
		''' fixed-size, so Add on it throws.
		''' </summary>
		Private Shared ReadOnly EmptyResult As IList(Of EndValueCalculation) = New EndValueCalculation(-1) {}

		Public Sub New(contextFactory As Func(Of Entities))
			' Fails at construction, so every later read can call the factory without a null
			' check.
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

			_contextFactory = contextFactory
		End Sub

#Region "Methods (5) "

		' Public Methods (5) 

		Public Overrides Sub Add(calculation As EndValueCalculation) Implements IEndValueCalculationsRepository.Add
			MyBase.Add(calculation)
		End Sub

		Public Overrides Sub Delete(calculation As EndValueCalculation) Implements IEndValueCalculationsRepository.Delete
			MyBase.Delete(calculation)
		End Sub

		Public Overrides Sub MarkAsChanged(calculation As EndValueCalculation) Implements IEndValueCalculationsRepository.MarkAsChanged
			MyBase.MarkAsChanged(calculation)
		End Sub

		Public Overrides Sub ClearChanges() Implements IEndValueCalculationsRepository.ClearChanges
			MyBase.ClearChanges()
		End Sub

		''' <summary>
		''' Stages inserts, then updates, then removals. Each step runs only when its list has
		''' entries, which avoids a query that would do nothing. No commit happens here.
		''' </summary>
		Public Overloads Sub SaveChanges(context As Entities)
			If _added.Count > 0 Then
				SaveNew(context)
			End If
			If _changed.Count > 0 Then
				SaveChanged(context)
			End If
			If _deleted.Count > 0 Then
				SaveDeleted(context)
			End If
		End Sub

#End Region

#Region "Methods (6) "

		' Public Methods (1) 

		Public Async Function GetCalculationsAsync(modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of EndValueCalculation)) Implements IEndValueCalculationsRepository.GetCalculationsAsync
			' A Nothing or empty id list returns the shared empty array and skips the database
			' query.
			If modelIds Is Nothing OrElse modelIds.Count = 0 Then
				Return EmptyResult
			End If
			Dim calcs = Await GetCalculationsAsync(Function(x) modelIds.Contains(x.ModellUID))

			' Pending local adds, edits and deletes are merged into the loaded rows, keyed by
			' the calculation's Id and limited to the requested models.
			HandleLocalChanges(calcs, Function(x) x.Id, Function(x) modelIds.Contains(x.ModelId))

			Return calcs
		End Function

		' Private Methods (5) 

		Private Async Function GetCalculationsAsync(query As Expression(Of Func(Of FST_Abrechnungsmodelle_Abschlussberechnungen, Boolean))) As Task(Of List(Of EndValueCalculation))
			' The context is disposed only after the awaited query has finished.
			Using context = _contextFactory.Invoke()
				Return Await GetCalculationsAsync(context, query).ConfigureAwait(False)
			End Using
		End Function

		Private Async Function GetCalculationsAsync(context As Entities, query As Expression(Of Func(Of FST_Abrechnungsmodelle_Abschlussberechnungen, Boolean))) As Task(Of List(Of EndValueCalculation))
			' The filter expression is translated into SQL. Each row is then projected onto the
			' model, for example BerechnungUID becomes Id and Wert becomes Value.
			Return Await (From calc In context.FST_Abrechnungsmodelle_AbschlussberechnungenSet.Where(query)
				Select New EndValueCalculation With {.Id = calc.BerechnungUID, .ModelId = calc.ModellUID, .Operator = calc.Operator, .SortId = calc.SortId, .Value = calc.Wert, .ValueType = calc.Werttyp}).ToListAsync().
				ConfigureAwait(False)
		End Function

		Private Sub SaveChanged(context As Entities)
			' Despite the variable name, these are calculation ids. All matching rows load in one
			' query and are keyed by id.
			Dim modelIds = From calc In _changed Select calc.Id
			Dim dics = context.FST_Abrechnungsmodelle_AbschlussberechnungenSet.
							Where(Function(x) modelIds.Contains(x.BerechnungUID)).
							ToDictionary(Function(x) x.BerechnungUID, Function(x) x)
			Dim dbCalc As FST_Abrechnungsmodelle_Abschlussberechnungen = Nothing

			For Each calc As EndValueCalculation In _changed
				' Changes whose row no longer exists are skipped without error. Setting properties
				' on the tracked entity lets the context detect the update.
				If dics.TryGetValue(calc.Id, dbCalc) Then
					dbCalc.ModellUID = calc.ModelId
					dbCalc.Operator = calc.Operator
					dbCalc.SortId = calc.SortId
					dbCalc.Wert = calc.Value
					dbCalc.Werttyp = calc.ValueType
				End If
			Next
		End Sub

		Private Sub SaveDeleted(context As Entities)
			Dim modelIds = From calc In _deleted Select calc.Id
			' The rows are loaded first because RemoveRange works on entity instances, not on ids.
			' Ids that have no row are simply ignored.
			Dim resultSet = context.FST_Abrechnungsmodelle_AbschlussberechnungenSet.Where(Function(x) modelIds.Contains(x.BerechnungUID)).ToList()
			context.FST_Abrechnungsmodelle_AbschlussberechnungenSet.RemoveRange(resultSet)
		End Sub

		Private Sub SaveNew(context As Entities)
			' This query is deferred, so the new entities are only built when AddRange enumerates
			' it.
			Dim calcs = From calc In _added Select New FST_Abrechnungsmodelle_Abschlussberechnungen With {
							.BerechnungUID = calc.Id,
							.ModellUID = calc.ModelId,
							.Operator = calc.Operator,
							.SortId = calc.SortId,
							.Wert = calc.Value,
							.Werttyp = calc.ValueType}
			context.FST_Abrechnungsmodelle_AbschlussberechnungenSet.AddRange(calcs)
		End Sub

#End Region

	End Class
End Namespace
