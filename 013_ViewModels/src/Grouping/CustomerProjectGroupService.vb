' Groups items by customer project. SetGroupings first calls the base ClearGroupings on the items,
' then copies each item's project id, name and sort value into its generic grouping fields.
' GetGroupings applies this to a list copy of the input and returns the distinct groups.
Imports Models.Grouping

Namespace Grouping
	Public Class CustomerProjectGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of ICustomerProjectGroupable)

		Public Sub New()
			MyBase.New(Nothing)
		End Sub

		Public Sub SetGroupings(ByVal items As IEnumerable(Of ICustomerProjectGroupable)) Implements IGroupService(Of ICustomerProjectGroupable).SetGroupings
			ClearGroupings(items)

			' The sort field takes the project's own sort value rather than its name or id.
			For Each item As ICustomerProjectGroupable In items
				item.Groupable_Id = item.Groupable_CustomerProjectId
				item.Groupable_Name = item.Groupable_CustomerProjectName
				item.Groupable_Sort = item.Groupable_CustomerProjectSort
			Next
		End Sub

		Public Function GetGroupings(ByVal items As IEnumerable(Of ICustomerProjectGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of ICustomerProjectGroupable).GetGroupings
			' The input is copied into a list so it is enumerated only once. Distinct keeps the
			' first item GroupableComparer sees for each group, in input order.
			Dim newItems As List(Of ICustomerProjectGroupable) = New List(Of ICustomerProjectGroupable)(items)
			SetGroupings(newItems)
			Return newItems.Distinct(New GroupableComparer).ToList()
		End Function
	End Class
End Namespace
