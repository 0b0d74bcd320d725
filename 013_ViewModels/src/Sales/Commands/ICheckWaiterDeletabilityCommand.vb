' Reports asynchronously whether a waiter in a given stock may be deleted.
Namespace Sales.Commands
    Public Interface ICheckWaiterDeletabilityCommand

        Function IsWaiterDeletableAsync(stock As Integer, waiter As Integer) As Task(Of Boolean)

    End Interface
End Namespace
