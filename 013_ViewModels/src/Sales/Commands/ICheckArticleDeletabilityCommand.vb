' Reports asynchronously whether an article in a given stock may be deleted.
Namespace Sales.Commands
    Public Interface ICheckArticleDeletabilityCommand

        Function IsArticleDeletableAsync(stock As Integer, article As Integer) As Task(Of Boolean)

    End Interface
End Namespace
