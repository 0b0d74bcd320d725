' Stages waiter edits and reads the waiters of a stock number.
Namespace Sales.Repositories
    Public Interface IWaitersRepository

        Sub Add(group As Waiter)
        Sub Delete(group As Waiter)
        Sub MarkAsChanged(group As Waiter)
        Sub ClearChanges()

        Function GetStockWaiters(stock As Integer) As IList(Of Waiter)

    End Interface
End Namespace
