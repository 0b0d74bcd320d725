' Turns a list of article sales into chart-ready totals per time period and category, at three
' granularities: quarter, half-year and month. Each summarizer groups the sales by year, period
' and category, sorts the groups by year and then period, and emits one TimeRangeSummary per
' group. That summary carries the summed Brutto, the first sale's color and a period label. A null
' input is treated as empty.
Imports Models.Analysis.ArticleProgress
Namespace Analysis.ArticleProgress

    Public Class QuarterlyTimeRangeSummarizer
        Implements ITimeRangeSummarizer

        Public Function GetSummary(data As IEnumerable(Of ArticleSale)) As IEnumerable(Of TimeRangeSummary) Implements ITimeRangeSummarizer.GetSummary

            ' Substituting an empty array keeps a null input from throwing and yields an empty
            ' summary instead.
            Dim sales = If(data Is Nothing, New ArticleSale() {}, data)

            ' LINQ grouping keeps groups in order of first appearance and OrderBy is stable, so
            ' categories within one period keep that order.
            Dim summary = From x In sales
                          Group x By x.Year, x.Quarter, x.Category
                          Into Group = Group
                          Order By Year, Quarter

            ' Two sales in quarter 2 of year Y, same category, with Brutto 10 and 5, give one
            ' entry labelled "Q2/Y" with value 15 and the first sale's color.
            Return summary.Select(Function(a) New TimeRangeSummary() With {.CategoryColor = a.Group.First().CategoryColor, .CategoryName = a.Category, .TimeRange = $"Q{a.Quarter}/{a.Year}", .Value = a.Group.Sum(Function(s) s.Brutto)})
        End Function

    End Class

    Public Class HalfYearlyTimeRangeSummarizer
        Implements ITimeRangeSummarizer

        Public Function GetSummary(data As IEnumerable(Of ArticleSale)) As IEnumerable(Of TimeRangeSummary) Implements ITimeRangeSummarizer.GetSummary

            Dim sales = If(data Is Nothing, New ArticleSale() {}, data)

            Dim summary = From x In sales
                          Group x By x.Year, x.YearHalf, x.Category
                          Into Group = Group
                          Order By Year, YearHalf

            ' The YearHalf value is used in the label as is, with no prefix.
            Return summary.Select(Function(a) New TimeRangeSummary() With {.CategoryColor = a.Group.First().CategoryColor, .CategoryName = a.Category, .TimeRange = $"{a.YearHalf}/{a.Year}", .Value = a.Group.Sum(Function(s) s.Brutto)})
        End Function

    End Class

    Public Class MonthlyTimeRangeSummarizer
        Implements ITimeRangeSummarizer

        ''' <summary>
        ''' Filled once on the first valid month lookup and reused by later calls on this instance.
        ''' </summary>
        Private _monthNames As New Dictionary(Of Integer, String)

        Public Function GetSummary(data As IEnumerable(Of ArticleSale)) As IEnumerable(Of TimeRangeSummary) Implements ITimeRangeSummarizer.GetSummary

            Dim sales = If(data Is Nothing, New ArticleSale() {}, data)

            Dim summary = From x In sales
                          Group x By x.Year, x.Month, x.Category
                          Into Group = Group
                          Order By Year, Month

            Return summary.Select(Function(a) New TimeRangeSummary() With {.CategoryColor = a.Group.First().CategoryColor, .CategoryName = a.Category, .TimeRange = $"{GetMonthName(a.Month)}/{a.Year}", .Value = a.Group.Sum(Function(s) s.Brutto)})
        End Function

        Private Function GetMonthName(month As Integer) As String
            ' A month outside 1 to 12 returns Nothing, which interpolates as empty, so the label
            ' becomes "/Y".
            If month > 0 AndAlso
               month <= 12 Then

                If _monthNames.Count = 0 Then

                    For m = 1 To 12

                        ' The format "MMM" gives the abbreviated month name in the current
                        ' culture, which stays fixed once the cache is filled.
                        _monthNames.Add(m, New DateTime(DateTime.Now.Year, m, 1).ToString("MMM"))

                    Next

                End If

                Return _monthNames(month)

            End If

            Return Nothing
        End Function

    End Class

End Namespace
