' Groups customer-related items by customer. SetGroupings copies each item's customer id, name and
' code into its generic grouping id, name and sort fields. GetGroupings runs that on a copy of the
' input and returns one item per group.
Imports Models.Grouping

Namespace Grouping
	Public Class CustomerGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of ICustomerGroupable)

		Public Sub New()
			MyBase.New(Nothing)
		End Sub

		Public Sub SetGroupings(ByVal items As IEnumerable(Of ICustomerGroupable)) Implements IGroupService(Of ICustomerGroupable).SetGroupings
			ClearGroupings(items)

			For Each item As ICustomerGroupable In items
				item.Groupable_Id = item.Groupable_CustomerId
				item.Groupable_Name = item.Groupable_CustomerName
				item.Groupable_Sort = item.Groupable_CustomerCode
			Next
		End Sub

		Public Function GetGroupings(ByVal items As IEnumerable(Of ICustomerGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of ICustomerGroupable).GetGroupings
			' The input is enumerated once into a list, so SetGroupings and the Distinct pass work
			' on the same item instances. Distinct keeps the first item of each group that
			' GroupableComparer treats as equal, in input order.
			Dim newItems As List(Of ICustomerGroupable) = New List(Of ICustomerGroupable)(items)
			SetGroupings(newItems)
			Return newItems.Distinct(New GroupableComparer).ToList()
		End Function
	End Class
End Namespace
