Imports Models.Grouping

Namespace Grouping
	''' <summary>
	''' Groups items by editor (the employment that works on them), as the task board's editor
	''' grouping does: id and name, no sort key of its own.
	''' </summary>
	Public Class EditorGroupService
		Inherits GroupServiceBase
		Implements IGroupService(Of IEditorGroupable)

		Public Sub New()
			MyBase.New(Nothing)
		End Sub

		Public Sub SetGroupings(ByVal items As IEnumerable(Of IEditorGroupable)) Implements IGroupService(Of IEditorGroupable).SetGroupings
			ClearGroupings(items)

			For Each item As IEditorGroupable In items
				item.Groupable_Id = item.Groupable_EditorId
				item.Groupable_Name = item.Groupable_EditorName
			Next
		End Sub

		Public Function GetGroupings(ByVal items As IEnumerable(Of IEditorGroupable)) As IEnumerable(Of IGroupable) Implements IGroupService(Of IEditorGroupable).GetGroupings
			' Copying the items means a lazily built sequence is enumerated only once. The items
			' that get their group values are then the same ones that Distinct compares.
			Dim newItems As List(Of IEditorGroupable) = New List(Of IEditorGroupable)(items)
			SetGroupings(newItems)
			' One item stands for each group, and Distinct keeps the first one it meets. An empty
			' input gives an empty list.
			Return newItems.Distinct(New GroupableComparer).ToList()
		End Function
	End Class
End Namespace
