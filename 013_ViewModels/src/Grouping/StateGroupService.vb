Imports Models.Grouping

Namespace Grouping
	''' <summary>
	''' Groups items by state, with the state's colour and icon.
	''' </summary>
	Public Class StateGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of IStateGroupable)

		''' <summary>
		''' This is the caption of the one group that takes every item without a state id.
		''' </summary>
		Public Sub New(emptyGroupCaption As String)
			MyBase.New(emptyGroupCaption)
		End Sub

		Public Sub SetGroupings(items As IEnumerable(Of IStateGroupable)) Implements IGroupService(Of IStateGroupable).SetGroupings
			ClearGroupings(items)
			For Each item In items
				' Unlike the category and group services, this passes the state's icon on to the
				' group.
				SetGroup(item, item.Groupable_StateId, item.Groupable_StateName, item.Groupable_StateSort, item.Groupable_StateColor, item.Groupable_StateIcon)
			Next
		End Sub

		Public Function GetGroupings(items As IEnumerable(Of IStateGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of IStateGroupable).GetGroupings
			' Returns one representative per state, the first in input order. An empty input gives
			' an empty list.
			Return GetFirstOfEachGroup(items, Me)
		End Function
	End Class
End Namespace
