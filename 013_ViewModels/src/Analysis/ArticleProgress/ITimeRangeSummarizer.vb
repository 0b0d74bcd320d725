' Turns a sequence of ArticleSale records into a sequence of TimeRangeSummary results for the
' article progress analysis.
Imports System.Collections.Generic
Imports Models.Analysis.ArticleProgress

Namespace Analysis.ArticleProgress
    Public Interface ITimeRangeSummarizer

        Function GetSummary(data As IEnumerable(Of ArticleSale)) As IEnumerable(Of TimeRangeSummary)

    End Interface
End Namespace
