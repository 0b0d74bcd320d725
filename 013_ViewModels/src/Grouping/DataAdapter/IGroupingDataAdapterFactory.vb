' Supplies adapters that, given ids, load task contexts or task folders along with their parents
' for grouping.
Imports Models.TaskManagement

Namespace Grouping.DataAdapter
	Public Interface IGroupingDataAdapterFactory

		Function GetTaskContextGroupingDataAdapter() As ITaskContextGroupingDataAdapter

		Function GetTaskFolderGroupingDataAdapter() As ITaskFolderGroupingDataAdapter

	End Interface

	Public Interface ITaskContextGroupingDataAdapter

		''' <summary>
		''' The result holds the parents as well, not only the items whose ids were passed in.
		''' </summary>
		Function GetTaskContextsWithParents(ids As IEnumerable(Of Guid)) As IEnumerable(Of TaskContext)

	End Interface

	Public Interface ITaskFolderGroupingDataAdapter

		Function GetFoldersWithParents(ids As IEnumerable(Of Guid)) As IEnumerable(Of TaskFolder)

	End Interface
End Namespace
