' Keeps pending bucket-set inserts, deletions and updates in memory and writes them to the
' database only when a save is requested. Add, Delete and MarkAsChanged move a set between three
' pending collections. SaveChanges(context) then turns them into entity operations on a context
' that the caller supplies, and the parameterless SaveChanges commits them in a context of its
' own. Reads join bucket sets with their department and business rows on a separate read-only
' context.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Models.ScrumBuckets

Namespace ScrumBuckets
Public Class BucketSetRepository
	Implements IBucketSetRepository

#Region " Fields "

	''' <summary>
	''' Invoked once per save or query, and each context it returns is disposed by the surrounding
	''' Using block.
	''' </summary>
	Private _contextFactory As Func(Of Entities)

	Private _newBucketSets As New HashSet(Of BucketSet)

	''' <summary>
	''' Deletions are kept by UID only, because the UID is all that is needed to find the rows to
	''' remove.
	''' </summary>
	Private _deletedBucketSets As New HashSet(Of Guid)

	Private _changedBucketSets As New HashSet(Of BucketSet)

#End Region

#Region " Constructor "

	Public Sub New(ContextFactory As Func(Of Entities))

		If (ContextFactory Is Nothing) Then Throw New ArgumentNullException("ContextFactory")
		Me._contextFactory = ContextFactory

	End Sub

#End Region

#Region " Public Methods "

	Public Sub Add(bucketSet As BucketSet) Implements IBucketSetRepository.Add

		If bucketSet Is Nothing Then Return

		If Not Me._newBucketSets.Contains(bucketSet) Then Me._newBucketSets.Add(bucketSet)

	End Sub

	Public Sub Delete(bucketSet As BucketSet) Implements IBucketSetRepository.Delete

		If bucketSet Is Nothing Then Return

		' A set that was added but never saved is simply dropped from the pending inserts, so
		' nothing reaches the database for it.
		If Me._newBucketSets.Contains(bucketSet) Then
			Me._newBucketSets.Remove(bucketSet)
		Else
			Me._deletedBucketSets.Add(bucketSet.BucketSetUID)
		End If

		' Pending edits to a deleted set are discarded so that no update is attempted for it.
		Me._changedBucketSets.Remove(bucketSet)

	End Sub

	Public Sub MarkAsChanged(bucketSet As BucketSet) Implements IBucketSetRepository.MarkAsChanged

		If bucketSet Is Nothing Then Return

		' A pending new set is inserted with its values as they are at save time, so it is not
		' also tracked as changed.
		If Not (Me._newBucketSets.Contains(bucketSet)) AndAlso Not (Me._changedBucketSets.Contains(bucketSet)) Then
			Me._changedBucketSets.Add(bucketSet)
		End If

	End Sub

	Public Sub ClearChanges() Implements IBucketSetRepository.ClearChanges

		Me._newBucketSets.Clear()
		Me._deletedBucketSets.Clear()
		Me._changedBucketSets.Clear()

	End Sub

	Public Sub SaveChanges() Implements IBucketSetRepository.SaveChanges

		' ClearChanges runs only after context.SaveChanges succeeds; if the commit throws, the
		' pending collections stay intact for another attempt.
		Using context As Entities = _contextFactory.Invoke()
			context.Database.Connection.Open()
			SaveChanges(context)
			context.SaveChanges()
			ClearChanges()
		End Using

	End Sub

	''' <summary>
	''' Only stages the work on the context: the caller must call context.SaveChanges and
	''' ClearChanges itself, as the unit of work does.
	''' </summary>
	Public Sub SaveChanges(context As Entities)

		If Me._changedBucketSets.Count > 0 Then SaveChangedBucketSets(context)
		If Me._deletedBucketSets.Count > 0 Then SaveDeletedBucketSets(context)
		If Me._newBucketSets.Count > 0 Then SaveNewBucketSets(context)

	End Sub

	Private Sub SaveNewBucketSets(context As Entities)

		' IstAktuell is always written as 0, here and on update.
		Dim bucketSets = Me._newBucketSets _
			.Select(Function(x) New BucketSets With
				{
					.AbteilungUID = x.DepartmentUID,
					.BetriebUID = x.BusinessUID,
					.Bezeichnung = x.Name,
					.IstAktuell = 0,
					.Kürzel = x.ShortName,
					.SetUID = x.BucketSetUID,
					.SortId = x.SortID
				})

		context.BucketSets.AddRange(bucketSets)

	End Sub

	Private Sub SaveDeletedBucketSets(context As Entities)

		Dim deletedSets = context.BucketSets.Where(Function(s) Me._deletedBucketSets.Contains(s.SetUID))
		' Link rows whose SetUID matches a deleted set are removed together with the sets
		' themselves.
		context.BucketSetBuckets.RemoveRange(context.BucketSetBuckets.Where(Function(s) Me._deletedBucketSets.Contains(s.SetUID)))
		context.BucketSets.RemoveRange(deletedSets)

	End Sub

	Private Sub SaveChangedBucketSets(context As Entities)

		Dim setToSave = Me._changedBucketSets.Select(Function(x) x.BucketSetUID)

		' For changed sets A and B where only A has a row, only A is updated and B is silently
		' skipped.
		Dim dbBucketSets = context.BucketSets _
			.Where(Function(x) setToSave.Contains(x.SetUID)) _
			.ToDictionary(Function(s) s.SetUID, Function(s) s)

		Dim dbBucketSet As BucketSets = Nothing
		For Each bucketSet In Me._changedBucketSets
			If dbBucketSets.TryGetValue(bucketSet.BucketSetUID, dbBucketSet) Then
				With dbBucketSet
					.AbteilungUID = bucketSet.DepartmentUID
					.BetriebUID = bucketSet.BusinessUID
					.Bezeichnung = bucketSet.Name
					.IstAktuell = 0
					.Kürzel = bucketSet.ShortName
					.SetUID = bucketSet.BucketSetUID
					.SortId = bucketSet.SortID
				End With
			End If
		Next

	End Sub

	Public Function GetBucketSets(Query As IQuery(Of BucketSet)) As IList(Of BucketSet) Implements IBucketSetRepository.GetBucketSets
		Using context As Entities = _contextFactory.Invoke()
			context.SetAsReadOnly()
			context.Database.Connection.Open()
			' ToList materialises the results before the Using block disposes the context.
			Return GetBucketSets(context).Where(Query.AsExpression).ToList
		End Using
	End Function

	Private Function GetBucketSets(context As Entities) As IQueryable(Of BucketSet)

		' Inner joins leave out any bucket set whose department or business has no matching row.
		Return context.BucketSets _
				.Join(context.FST_AbteilungenSet, Function(x) x.AbteilungUID, Function(depratment) depratment.AbteilungUID, Function(x, depratment) New With {.x = x, .depratment = depratment}) _
				.Join(context.FST_BetriebeSet, Function(x) x.x.BetriebUID, Function(business) business.BetriebUID, Function(x, business) New BucketSet With
					{
						.BucketSetUID = x.x.SetUID,
						.BusinessUID = x.x.BetriebUID,
						.BusinessName = business.Bezeichnung,
						.DepartmentUID = x.x.AbteilungUID,
						.DepartmentName = x.depratment.Bezeichnung,
						.Name = x.x.Bezeichnung,
						.ShortName = x.x.Kürzel,
						.SortID = x.x.SortId
					})

	End Function

#End Region

End Class
End Namespace
