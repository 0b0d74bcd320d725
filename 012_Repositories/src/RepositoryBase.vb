' Generic base for repositories that track pending work in memory, keeping items to insert, update
' and remove in three sets until a save. Add, Delete and MarkAsChanged move items between these
' sets. Deleting an item that is still pending insert simply forgets it. The save methods do
' nothing here; derived classes override the context overload, and the data-component entry point
' forwards to that overload. HandleLocalChanges lets a query merge database rows with these
' pending edits.
Imports Lorvator

Public MustInherit Class RepositoryBase(Of TType)
	Implements Models.IRepository(Of TType),
				IDataComponent

#Region "Fields"

	''' <summary>
	''' Items queued for insert; deleting one removes it from this set instead of queueing a delete.
	''' </summary>
	Protected _added As HashSet(Of TType)


	Protected _changed As HashSet(Of TType)


	Protected _deleted As HashSet(Of TType)

#End Region 'Fields


#Region "Constructor"

	Protected Sub New()
		_added = New HashSet(Of TType)
		_changed = New HashSet(Of TType)
		_deleted = New HashSet(Of TType)
	End Sub

#End Region 'Constructor


#Region "Methods"

	Public Overridable Sub Add(ByVal item As TType) Implements Models.IRepository(Of TType).Add
		If item Is Nothing Then Return

		_added.Add(item)
	End Sub


	Public Overridable Sub Delete(ByVal item As TType) Implements Models.IRepository(Of TType).Delete
		' Repeat deletes are ignored. For example, Add(x) then Delete(x) leaves x in none of the
		' three sets.
		If item Is Nothing OrElse _deleted.Contains(item) Then Return

		If _added.Contains(item) Then
			_added.Remove(item)
		Else
			_deleted.Add(item)
		End If

		' A pending update is dropped because the delete supersedes it.
		_changed.Remove(item)
	End Sub


	Public Overridable Sub MarkAsChanged(ByVal item As TType) Implements Models.IRepository(Of TType).MarkAsChanged
		' An item still pending insert is written whole, so it needs no update entry.
		If item Is Nothing OrElse _added.Contains(item) Then Return

		_changed.Add(item)
	End Sub


	Public Overridable Sub ClearChanges() Implements Models.IRepository(Of TType).ClearChanges
		_added.Clear()
		_changed.Clear()
		_deleted.Clear()
	End Sub


	Public Overridable Sub SaveChanges() Implements Models.IRepository(Of TType).SaveChanges
		' nothing to do here!
	End Sub


	Public Overridable Sub SaveChanges(ByVal context As DataModels.HumanResources.Entities)
		' empty implementation
	End Sub


	''' <summary>
	''' Unwraps the entities context and calls the overridable overload, so derived classes only
	''' need to override that overload.
	''' </summary>
	Public Sub SaveChanges(ByVal context As DataComponentContext) Implements IDataComponent.SaveChanges
		SaveChanges(context.EntitiesContext)
	End Sub


	Protected Sub HandleLocalChanges(Of TKey)(ByVal dbResult As List(Of TType), ByVal getKey As Func(Of TType, TKey), ByVal localQuery As Func(Of TType, Boolean))
		' With no database rows, nothing is merged, not even added items.
		If dbResult.Count = 0 Then Return

		If _changed.Count > 0 OrElse _deleted.Count > 0 Then
			Dim changedKeys As HashSet(Of TKey) = GetLocalKeys(getKey)

			' Walks backward so RemoveAt does not shift rows that are still to be checked. For
			' example, with database keys 1, 2 and 3, changed {2} and deleted {3}, only row 1
			' stays; the local version of 2 is then appended if localQuery accepts it.
			For i As Integer = dbResult.Count - 1 To 0 Step -1
				If changedKeys.Contains(getKey(dbResult(i))) Then
					dbResult.RemoveAt(i)
				End If
			Next
		End If

		If _added.Count > 0 Then
			dbResult.AddRange(_added.Where(localQuery))
		End If
		If _changed.Count > 0 Then
			dbResult.AddRange(_changed.Where(localQuery))
		End If
	End Sub


	''' <summary>
	''' Collects the keys of changed and deleted items into one set, so each database row is tested
	''' with a single lookup.
	''' </summary>
	Private Function GetLocalKeys(Of TKey)(ByVal getKey As Func(Of TType, TKey)) As HashSet(Of TKey)
		Dim keys As New HashSet(Of TKey)

		For i As Integer = 0 To _changed.Count - 1
			keys.Add(getKey(_changed(i)))
		Next
		For i As Integer = 0 To _deleted.Count - 1
			keys.Add(getKey(_deleted(i)))
		Next

		Return keys
	End Function

#End Region 'Methods

End Class
