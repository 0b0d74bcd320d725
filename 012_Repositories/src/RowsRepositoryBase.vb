Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources

''' <summary>
''' A RepositoryBase whose items stand as rows of one entity set under a Guid key. SaveChanges
''' writes the pending items through a context of its own and then clears them;
''' SaveChanges(context) only stages them on the caller's context.
''' </summary>
Public MustInherit Class RowsRepositoryBase(Of TType, TRow As Class)
	Inherits RepositoryBase(Of TType)

	Protected ReadOnly _contextFactory As Func(Of Entities)

	Protected Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
		_contextFactory = contextFactory
	End Sub

	Protected MustOverride Function GetRows(context As Entities) As DbSet(Of TRow)

	Protected MustOverride Function GetKey(item As TType) As Guid

	Protected MustOverride Function GetKey(row As TRow) As Guid

	''' <summary>The rows whose keys are among the given ones, as the store filters them.</summary>
	Protected MustOverride Function HasKeyIn(keys As List(Of Guid)) As Expression(Of Func(Of TRow, Boolean))

	''' <summary>A new row that holds the item's key.</summary>
	Protected MustOverride Function NewRow(item As TType) As TRow

	''' <summary>Writes the item's values, all but its key, into the row.</summary>
	Protected MustOverride Sub CopyTo(item As TType, row As TRow)

	''' <summary>The keys of the changed and deleted items, whose stored rows reads leave out.</summary>
	Protected Function GetPendingKeys() As List(Of Guid)
		Return _changed.Concat(_deleted).Select(Function(x) GetKey(x)).ToList()
	End Function

	Public Overrides Sub SaveChanges()
		Using context = _contextFactory()
			SaveChanges(context)
			context.SaveChanges()
		End Using
		ClearChanges()
	End Sub

	''' <summary>
	''' Changed items whose row is no longer stored are skipped.
	''' </summary>
	Public Overrides Sub SaveChanges(context As Entities)
		Dim rows = GetRows(context)
		If _changed.Count > 0 Then
			Dim stored = rows.Where(HasKeyIn(_changed.Select(Function(x) GetKey(x)).ToList())).ToDictionary(Function(x) GetKey(x))
			Dim row As TRow = Nothing
			For Each item In _changed
				If stored.TryGetValue(GetKey(item), row) Then CopyTo(item, row)
			Next
		End If
		If _deleted.Count > 0 Then rows.RemoveRange(rows.Where(HasKeyIn(_deleted.Select(Function(x) GetKey(x)).ToList())))
		For Each item In _added
			Dim row = NewRow(item)
			CopyTo(item, row)
			rows.Add(row)
		Next
	End Sub

End Class
