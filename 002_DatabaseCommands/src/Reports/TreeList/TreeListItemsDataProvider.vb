' Supplies the tree list items selected in a report filter, read from the repository by their Guid
' ids.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.TreeLists
Imports ViewModels.Reports

Namespace Reports.TreeList
Public Class TreeListItemsDataProvider
    Implements IReportDataProvider(Of ITreeListFilterResolver, TreeListItem)

    Private _repository As Repositories.TreeLists.TreeListItemRepository

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _repository = New Repositories.TreeLists.TreeListItemRepository(contextFactory)
    End Sub
    Public Function GetData(filter As ITreeListFilterResolver) As IEnumerable(Of TreeListItem) Implements IReportDataProvider(Of ITreeListFilterResolver, TreeListItem).GetData
        If filter.SelectedItems Is Nothing OrElse filter.SelectedItems.Count = 0 Then Return {}
        ' Cast runs lazily, so a selected item that is not a Guid fails inside this Try; like any
        ' repository failure, it produces an empty sequence instead of an exception.
        Try
            Dim ids = filter.SelectedItems.Cast(Of Guid)
            Return _repository.GetListsItems(ids)
        Catch
            Return {}
        End Try
    End Function
End Class
End Namespace
