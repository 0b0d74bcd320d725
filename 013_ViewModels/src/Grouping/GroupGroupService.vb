Imports Models.Grouping

Namespace Grouping
	''' <summary>
	''' Groups items by group, sorted by the group's sort number.
	''' </summary>
	Public Class GroupGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of IGroupGroupable)

		''' <summary>
		''' Items without a group id are named by this caption and end up together in one group.
		''' </summary>
		Public Sub New(emptyGroupCaption As String)
			MyBase.New(emptyGroupCaption)
		End Sub

		Public Sub SetGroupings(items As IEnumerable(Of IGroupGroupable)) Implements IGroupService(Of IGroupGroupable).SetGroupings
			ClearGroupings(items)
			For Each item In items
				' The values are cleared first, so no parent or icon from an earlier grouping
				' survives.
				SetGroup(item, item.Groupable_GroupId, item.Groupable_GroupName, item.Groupable_GroupSortId, item.Groupable_GroupColor)
			Next
		End Sub

		Public Function GetGroupings(items As IEnumerable(Of IGroupGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of IGroupGroupable).GetGroupings
			' Returns one item per group id, the first one met in the input's order.
			Return GetFirstOfEachGroup(items, Me)
		End Function
	End Class
End Namespace
