Imports ViewModels.Grouping.DataAdapter

Namespace Grouping
    ''' <summary>
    ''' Groups tasks by context; the groups are the contexts with their parents, as the data adapter
    ''' gives them.
    ''' </summary>
    Public Class TaskContextGroupService
        Inherits GroupServiceBase
        Implements IGroupService(Of Models.Grouping.ITaskContextGroupable)

        Private _dataAdapter As ITaskContextGroupingDataAdapter

        Public Sub New(dataAdapter As ITaskContextGroupingDataAdapter)
            MyBase.New(Nothing)
            _dataAdapter = dataAdapter
        End Sub

        Public Sub SetGroupings(items As IEnumerable(Of Models.Grouping.ITaskContextGroupable)) Implements IGroupService(Of Models.Grouping.ITaskContextGroupable).SetGroupings
            ClearGroupings(items)
            For Each item In items
                SetGroup(item, item.Groupable_TaskContextId, item.Groupable_TaskContextName, item.Groupable_TaskContextSort, item.Groupable_TaskContextColor)
                item.Groupable_ParentId = item.Groupable_TaskContextParentId
            Next
        End Sub

        ''' <summary>
        ''' Reads the ids that SetGroupings wrote, so SetGroupings must run on the same items first.
        ''' </summary>
        Public Function GetGroupings(items As IEnumerable(Of Models.Grouping.ITaskContextGroupable)) As IEnumerable(Of Models.Grouping.IGroupable) Implements IGroupService(Of Models.Grouping.ITaskContextGroupable).GetGroupings
            Dim ids = items.Select(Function(s) s.Groupable_Id.GetValueOrDefault).Distinct
            Return _dataAdapter.GetTaskContextsWithParents(ids)
        End Function

    End Class
End Namespace
