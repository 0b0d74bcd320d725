' Groups calendar items into per-day sets keyed by their Day and drops any item whose Id is
' already stored for that day. Lookups for a day order that day's items by Typ, then by Priority.
Imports Models.Solrotro.Calendar

Namespace Solrotro.Calendar
	Public Class CalendarItemCollection

		Private _items As New Dictionary(Of Date, HashSet(Of CalendarItem))
		Public Sub AddItems(items As IEnumerable(Of CalendarItem))
			Dim itemSet As HashSet(Of CalendarItem) = Nothing
			For Each item In items
				If _items.TryGetValue(item.Day, itemSet) Then
					' Duplicates are matched by Id only, so a later item with an Id already stored
					' for that day is ignored even if its other fields differ.
					If Not itemSet.Select(Function(s) s.Id).Contains(item.Id) Then
						itemSet.Add(item)
					End If
				Else
					_items.Add(item.Day, New HashSet(Of CalendarItem)({item}))
				End If
			Next

		End Sub
		Public Sub Clear()
			_items.Clear()
		End Sub
		''' <summary>
		''' This class only stores LoadedFrom and LoadedUntil and never reads them itself.
		''' </summary>
		Private _loadedFrom As Date?
		Public Property LoadedFrom As Date?
			Get
				Return Me._loadedFrom
			End Get
			Set(value As Date?)
				If Not Object.Equals(Me._loadedFrom, value) Then
					Me._loadedFrom = value
				End If
			End Set
		End Property
		Private _loadedUntil As Date?
		Public Property LoadedUntil As Date?
			Get
				Return Me._loadedUntil
			End Get
			Set(value As Date?)
				If Not Object.Equals(Me._loadedUntil, value) Then
					Me._loadedUntil = value
				End If
			End Set
		End Property
		Public Function GetVisibleItem(day As Date) As CalendarItem
			If _items Is Nothing OrElse _items.Count = 0 Then
				Return Nothing
			End If
			Dim itemSet As HashSet(Of CalendarItem) = Nothing

			If _items.TryGetValue(day, itemSet) Then
				' The lowest Typ wins and Priority breaks ties, so Typ 1 with Priority 5 beats Typ
				' 2 with Priority 0.
				Return itemSet.OrderBy(Function(s) s.Typ).ThenBy(Function(s) s.Priority).FirstOrDefault
			End If
			Return Nothing
		End Function
		Public Function GetDayText(day As Date) As String
			If _items Is Nothing OrElse _items.Count = 0 Then
				Return Nothing
			End If
			Dim itemSet As HashSet(Of CalendarItem) = Nothing
			If _items.TryGetValue(day, itemSet) Then


				Dim itemList As New System.Text.StringBuilder
				For Each item In itemSet.OrderBy(Function(s) s.Typ).ThenBy(Function(s) s.Priority)

					' Each item adds one "-Name" line in the same order, so the first line names
					' the visible item.
					itemList.Append("-")
					itemList.AppendLine(item.Name)
				Next
				Return itemList.ToString
			End If
			Return Nothing
		End Function
	End Class


End Namespace
