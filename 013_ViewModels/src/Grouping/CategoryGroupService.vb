Imports Models.Grouping

Namespace Grouping
	''' <summary>
	''' Groups items by category, sorted by the category's sort number.
	''' </summary>
	Public Class CategoryGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of ICategoryGroupable)

		''' <summary>
		''' The caption names the group of items without a category id. All such items share one
		''' group, because their null ids compare equal.
		''' </summary>
		Public Sub New(emptyGroupCaption As String)
			MyBase.New(emptyGroupCaption)
		End Sub

		Public Sub SetGroupings(items As IEnumerable(Of ICategoryGroupable)) Implements IGroupService(Of ICategoryGroupable).SetGroupings
			ClearGroupings(items)
			For Each item In items
				' The values are cleared first, so no item keeps a stale parent or icon. The
				' category sort number becomes the group's sort.
				SetGroup(item, item.Groupable_CategoryId, item.Groupable_CategoryName, item.Groupable_CategorySortId, item.Groupable_CategoryColor)
			Next
		End Sub

		Public Function GetGroupings(items As IEnumerable(Of ICategoryGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of ICategoryGroupable).GetGroupings
			Return GetFirstOfEachGroup(items, Me)
		End Function
	End Class
End Namespace
