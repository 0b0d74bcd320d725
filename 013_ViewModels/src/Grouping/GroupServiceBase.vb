Imports Models.Grouping

Namespace Grouping
	''' <summary>
	''' Common part of the group services: the caption of the group that holds the items without a
	''' group value, clearing the group values before they are set anew, and one item per group.
	''' </summary>
	Public MustInherit Class GroupServiceBase

		Protected ReadOnly Property EmptyGroupCaption As String

		Protected Sub New(emptyGroupCaption As String)
			Me.EmptyGroupCaption = emptyGroupCaption
		End Sub

		Public Shared Sub ClearGroupings(items As IEnumerable(Of IGroupable))
			For Each item In items
				item.Groupable_Id = Nothing
				item.Groupable_ParentId = Nothing
				item.Groupable_Name = Nothing
				item.Groupable_Sort = 0
				item.Groupable_Color = 0
				item.Groupable_Icon = Nothing
			Next
		End Sub

		''' <summary>
		''' An item without a group id goes to the group named by EmptyGroupCaption.
		''' </summary>
		Protected Sub SetGroup(item As IGroupable, id As Guid?, name As String, sort As Integer, color As Integer, Optional icon As Byte() = Nothing)
			item.Groupable_Id = id
			item.Groupable_Name = If(id.HasValue, name, EmptyGroupCaption)
			item.Groupable_Sort = sort
			item.Groupable_Color = color
			item.Groupable_Icon = icon
		End Sub

		''' <summary>
		''' Groups a copy of the items, so a lazy sequence is read once, and keeps the first item of
		''' each group.
		''' </summary>
		Protected Shared Function GetFirstOfEachGroup(Of T As IGroupable)(items As IEnumerable(Of T), service As IGroupService(Of T)) As IEnumerable(Of IGroupable)
			Dim newItems As New List(Of T)(items)
			service.SetGroupings(newItems)
			Return newItems.Cast(Of IGroupable).Distinct(New GroupableComparer).ToList()
		End Function

	End Class

	''' <summary>
	''' Two items are in the same group when their Groupable_Id is equal.
	''' </summary>
	Public Class GroupableComparer
		Implements IEqualityComparer(Of IGroupable)

		Public Overloads Function Equals(x As IGroupable, y As IGroupable) As Boolean Implements IEqualityComparer(Of IGroupable).Equals
			Return Nullable.Equals(x?.Groupable_Id, y?.Groupable_Id)
		End Function

		Public Overloads Function GetHashCode(item As IGroupable) As Integer Implements IEqualityComparer(Of IGroupable).GetHashCode
			Return If(item?.Groupable_Id, Guid.Empty).GetHashCode()
		End Function

	End Class
End Namespace
