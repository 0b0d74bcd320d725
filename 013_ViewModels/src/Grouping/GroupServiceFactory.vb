' Creates a new grouping service for each kind of groupable item on every call, with nothing
' cached. Only the task-context and task-folder services get a data adapter, taken from the
' injected adapter factory. The category, group and state services receive the optional
' emptyGroupCaption argument, which defaults to Nothing.
Imports Models.Grouping
Imports ViewModels.Grouping.DataAdapter

Namespace Grouping
	Public Class GroupServiceFactory
		Implements IGroupServiceFactory

		''' <summary>
		''' Private and assigned only in the constructor, so it is never Nothing after construction.
		''' </summary>
		Private _dataAdapterFactory As IGroupingDataAdapterFactory

		Public Sub New(ByVal dataAdapterFactory As IGroupingDataAdapterFactory)
			' Because Nothing is rejected here, the null-conditional calls in
			' GetTaskContextGroupService and GetTaskFolderGroupService always reach a factory.
			If dataAdapterFactory Is Nothing Then Throw New ArgumentNullException("dataAdapterFactory")

			_dataAdapterFactory = dataAdapterFactory
		End Sub

		''' <summary>
		''' When no caption is given, Nothing is passed, the same value that CustomerGroupService
		''' and CustomerProjectGroupService hand to their base constructor.
		''' </summary>
		Public Function GetCategoryGroupService(Optional ByVal emptyGroupCaption As String = Nothing) As IGroupService(Of ICategoryGroupable) Implements IGroupServiceFactory.GetCategoryGroupService
			Return New CategoryGroupService(emptyGroupCaption)
		End Function

		Public Function GetCustomerProjectGroupService() As IGroupService(Of ICustomerProjectGroupable) Implements IGroupServiceFactory.GetCustomerProjectGroupService
			Return New CustomerProjectGroupService
		End Function

		Public Function GetDateGroupService() As IGroupService(Of IDateGroupable) Implements IGroupServiceFactory.GetDateGroupService
			Return New DateGroupService
		End Function

		Public Function GetGroupGroupService(Optional ByVal emptyGroupCaption As String = Nothing) As IGroupService(Of IGroupGroupable) Implements IGroupServiceFactory.GetGroupGroupService
			Return New GroupGroupService(emptyGroupCaption)
		End Function

		Public Function GetStateGroupService(Optional ByVal emptyGroupCaption As String = Nothing) As IGroupService(Of IStateGroupable) Implements IGroupServiceFactory.GetStateGroupService
			Return New StateGroupService(emptyGroupCaption)
		End Function

		Public Function GetTypeGroupService() As IGroupService(Of ITypeGroupable) Implements IGroupServiceFactory.GetTypeGroupService
			Return New TypeGroupService
		End Function

		Public Function GetTaskContextGroupService() As IGroupService(Of ITaskContextGroupable) Implements IGroupServiceFactory.GetTaskContextGroupService
			' The adapter is requested from the factory each time this method is called, when the
			' service is created.
			Return New TaskContextGroupService(_dataAdapterFactory?.GetTaskContextGroupingDataAdapter())
		End Function

		Public Function GetTaskFolderGroupService() As IGroupService(Of ITaskFolderGroupable) Implements IGroupServiceFactory.GetTaskFolderGroupService
			Return New TaskFolderGroupService(_dataAdapterFactory?.GetTaskFolderGroupingDataAdapter())
		End Function

		Public Function GetCustomerGroupService() As IGroupService(Of ICustomerGroupable) Implements IGroupServiceFactory.GetCustomerGroupService
			Return New CustomerGroupService
		End Function

		Public Function GetEditorGroupService() As IGroupService(Of IEditorGroupable) Implements IGroupServiceFactory.GetEditorGroupService
			Return New EditorGroupService
		End Function
	End Class
End Namespace
