' Reports asynchronously whether an article group in a given stock may be deleted.
Namespace Sales.Commands
    Public Interface ICheckArticleGroupDeletabilityCommand

        Function IsArticleGroupDeletableAsync(stock As Integer, articleGroup As Integer) As Task(Of Boolean)

    End Interface
End Namespace
