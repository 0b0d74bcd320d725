' Carries the date range for an article sales query, plus optional contract-state, process-state
' and process-type filters; the constructor sets only the two days.
Namespace Analysis.ArticleProgress
    Public Class ArticleSalesFilter
        Public Property ContractStates As IEnumerable(Of Guid)
        Public Property EndDay As Date
        Public Property ProcessStates As IEnumerable(Of Guid)
        Public Property ProcessTypes As IEnumerable(Of Integer)
        Public Property StartDay As Date

        Public Sub New(ByVal startDay As Date, ByVal endDay As Date)
            Me.StartDay = startDay
            Me.EndDay = endDay
        End Sub
    End Class
End Namespace
