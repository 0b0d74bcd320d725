' Hands out group services, each typed to one groupable interface, so a list can be grouped by
' category, date, state, customer, editor and other properties.
Imports Models.Grouping

Namespace Grouping
	Public Interface IGroupServiceFactory

		''' <summary>
		''' The optional empty-group caption, Nothing by default, is offered only by the category,
		''' group and state services.
		''' </summary>
		Function GetCategoryGroupService(Optional emptyGroupCaption As String = Nothing) As IGroupService(Of ICategoryGroupable)

		Function GetCustomerProjectGroupService() As IGroupService(Of ICustomerProjectGroupable)

		Function GetDateGroupService() As IGroupService(Of IDateGroupable)

		Function GetGroupGroupService(Optional emptyGroupCaption As String = Nothing) As IGroupService(Of IGroupGroupable)

		Function GetStateGroupService(Optional emptyGroupCaption As String = Nothing) As IGroupService(Of IStateGroupable)

		Function GetTypeGroupService() As IGroupService(Of ITypeGroupable)

		Function GetTaskContextGroupService() As IGroupService(Of ITaskContextGroupable)
		Function GetTaskFolderGroupService() As IGroupService(Of ITaskFolderGroupable)

		Function GetCustomerGroupService() As IGroupService(Of ICustomerGroupable)

		Function GetEditorGroupService() As IGroupService(Of IEditorGroupable)

	End Interface
End Namespace
