' Reports asynchronously whether a main group in a given stock may be deleted.
Namespace Sales.Commands
    Public Interface ICheckMainGroupDeletabilityCommand

        Function IsMainGroupDeletableAsync(stock As Integer, mainGroup As Integer) As Task(Of Boolean)

    End Interface
End Namespace
