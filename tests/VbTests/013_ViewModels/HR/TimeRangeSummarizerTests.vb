Imports Models.Analysis.ArticleProgress
Imports ViewModels.Analysis.ArticleProgress
Imports Xunit

Namespace ViewModelsHR
    Public Class TimeRangeSummarizerTests

        ''' <summary>
        ''' Derives Quarter as (month + 2) \ 3 and YearHalf as (month + 5) \ 6, so month 5 gives
        ''' quarter 2 and half 1, and month 12 gives quarter 4 and half 2. CategoryColor is the
        ''' category's length, so "Wartung" carries 7.
        ''' </summary>
        Private Shared Function Sale(year As Integer, month As Integer, category As String, brutto As Double) As ArticleSale
            Return New ArticleSale With {.Year = year, .Month = month, .Quarter = (month + 2) \ 3, .YearHalf = (month + 5) \ 6, .Category = category, .CategoryColor = category.Length, .Brutto = brutto}
        End Function

        <Fact>
        Public Sub Quarterly_SumsEachCategoryPerQuarter_InTimeOrder()
            ' The sales are deliberately out of time order, and the December 2023 sale comes last.
            Dim sales = {Sale(2024, 5, "Wartung", 50), Sale(2024, 1, "Lizenz", 100), Sale(2024, 2, "Lizenz", 20), Sale(2023, 12, "Lizenz", 7)}

            Dim rows = New QuarterlyTimeRangeSummarizer().GetSummary(sales).ToList()

            ' Q4/2023 must come first even though its sale was listed last, so the rows are
            ' ordered by time and not by input.
            Assert.Equal({"Q4/2023", "Q1/2024", "Q2/2024"}, rows.Select(Function(r) r.TimeRange))
            ' Q1/2024 holds 120 because the January 100 and the February 20 of "Lizenz" fall into
            ' one quarter and are summed.
            Assert.Equal({7.0, 120.0, 50.0}, rows.Select(Function(r) r.Value))
            Assert.Equal("Wartung", rows(2).CategoryName)
            ' The expected 7 is the length of "Wartung", which the Sale helper stores as its
            ' colour.
            Assert.Equal(7, rows(2).CategoryColor)
            ' A Nothing sales sequence must yield an empty summary rather than throw.
            Assert.Empty(New HalfYearlyTimeRangeSummarizer().GetSummary(Nothing))
        End Sub

    End Class
End Namespace
