' Stages main group edits and reads the main groups of a stock number.
Namespace Sales.Repositories
    Public Interface IMainGroupsRepository

        Sub Add(group As MainGroup)
        Sub Delete(group As MainGroup)
        Sub MarkAsChanged(group As MainGroup)
        Sub ClearChanges()

        Function GetStockGroups(stock As Integer) As IList(Of MainGroup)

    End Interface
End Namespace
