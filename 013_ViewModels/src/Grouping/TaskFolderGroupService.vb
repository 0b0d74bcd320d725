' Copies each task-folder item's folder identity, name, sort order, color and icon into its
' generic grouping properties, then asks the data adapter for the folders, with their parents,
' behind the collected ids. GetGroupings reads only Groupable_Id, so SetGroupings must run on the
' same items first or the lookup uses stale or empty ids. The adapter is required at construction
' and held for the service's lifetime, while the base class receives Nothing.
Imports ViewModels.Grouping.DataAdapter

Namespace Grouping
    Public Class TaskFolderGroupService
        Inherits GroupServiceBase
        Implements IGroupService(Of Models.Grouping.ITaskFolderGroupable)

        Private _dataAdapter As ITaskFolderGroupingDataAdapter

        Public Sub New(dataAdapter As ITaskFolderGroupingDataAdapter)
            MyBase.New(Nothing)

            If (dataAdapter Is Nothing) Then
                Throw New ArgumentNullException(NameOf(dataAdapter))
            End If

            _dataAdapter = dataAdapter
        End Sub

        Public Sub SetGroupings(items As IEnumerable(Of Models.Grouping.ITaskFolderGroupable)) Implements IGroupService(Of Models.Grouping.ITaskFolderGroupable).SetGroupings
            ClearGroupings(items)

            For Each item As Models.Grouping.ITaskFolderGroupable In items
                ' The non-null folder id wins unless it equals Guid.Empty, in which case
                ' Groupable_TaskFolderId is used instead.
                item.Groupable_Id = If(item.Groupable_TaskFolderNotNullId = Guid.Empty, item.Groupable_TaskFolderId, item.Groupable_TaskFolderNotNullId)
                item.Groupable_Name = item.Groupable_TaskFolderName
                item.Groupable_Sort = item.Groupable_TaskFolderSort
                item.Groupable_Color = item.Groupable_TaskFolderColor
                item.Groupable_Icon = item.Groupable_TaskFolderIcon
            Next
        End Sub

        Public Function GetGroupings(items As IEnumerable(Of Models.Grouping.ITaskFolderGroupable)) As IEnumerable(Of Models.Grouping.IGroupable) Implements IGroupService(Of Models.Grouping.ITaskFolderGroupable).GetGroupings
            ' An id with no value becomes Guid.Empty, so all ungrouped items collapse into a
            ' single Guid.Empty entry after Distinct. The query stays lazy until the adapter
            ' enumerates it.
            Dim ids = items.Select(Function(s) s.Groupable_Id.GetValueOrDefault).Distinct

            Return _dataAdapter.GetFoldersWithParents(ids)
        End Function

    End Class
End Namespace
