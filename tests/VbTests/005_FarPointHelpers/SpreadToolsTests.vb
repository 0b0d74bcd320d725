Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPointHelpers
Imports Xunit

''' <summary>A grid holding one sheet of the given size, as a form would set it up.</summary>
Public Module SpreadFixture
    ''' <summary>
    ''' Each call builds a new grid and hands it back through ByRef, because the tests need both the
    ''' grid and its sheet.
    ''' </summary>
    Public Function NewSheet(rows As Integer, columns As Integer, ByRef spread As FpSpread) As SheetView
        spread = New FpSpread()
        Dim sheet As New SheetView()
        spread.Sheets.Add(sheet)
        sheet.RowCount = rows
        sheet.ColumnCount = columns
        Return sheet
    End Function
End Module

Public Class SpreadToolsTests

    <Fact>
    Public Sub TypedValuesRoundTripAndSuppressedZerosReadAsTheDefault()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(2, 2, spread)

        ' SetValue takes (row, column), ReadValue (column, row).
        SpreadTools.SetValue(sheet, 0, 0, 12.5)
        SpreadTools.SetValue(sheet, 0, 1, New Date(2024, 3, 1))
        ' A zero written through SetValue is suppressed, so the cell stays empty.
        SpreadTools.SetValue(sheet, 1, 0, 0)

        Assert.Equal(12.5, SpreadTools.ReadValue(sheet, 0, 0, -1.0))
        ' Column 1, row 0 is the date cell written as row 0, column 1.
        Assert.Equal(New Date(2024, 3, 1), SpreadTools.ReadValue(sheet, 1, 0, Date.MinValue))
        Assert.Null(sheet.Cells(1, 0).Value)
        ' Column 0, row 1 is the suppressed zero. Its empty cell reads as the default 7.
        Assert.Equal(7, SpreadTools.ReadValue(sheet, 0, 1, 7))
        ' Column 5 lies outside the two-column sheet. That gives the default instead of an
        ' exception.
        Assert.Equal("außen", SpreadTools.ReadValue(sheet, 5, 0, "außen"))
    End Sub

    <Fact>
    Public Sub ANullableGuidWithANullDefaultIsReadFromTheCell()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(1, 1, spread)
        Dim id = Guid.NewGuid()
        sheet.Cells(0, 0).Value = id

        ' A Nothing default of type Guid? does not stop the cell's Guid from being read and
        ' returned.
        Assert.Equal(id, SpreadTools.ReadValue(sheet, 0, 0, CType(Nothing, Guid?)))
    End Sub

    <Fact>
    Public Sub ADateOutsideTheSheetReadsAsTheDefault()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(1, 1, spread)

        ' Column 3 lies outside the one-column sheet, so the default date comes back.
        Assert.Equal(New Date(2020, 5, 4), SpreadTools.ReadValue(sheet, 3, 0, New Date(2020, 5, 4)))
    End Sub

    <Fact>
    Public Sub ASuppressedMinimumDateLeavesTheCellEmpty()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(1, 1, spread)

        ' The overload that takes a single cell treats the minimum date like a zero and leaves the
        ' cell empty.
        SpreadTools.SetValue(sheet.Cells(0, 0), Date.MinValue)

        Assert.Null(sheet.Cells(0, 0).Value)
    End Sub

    <Fact>
    Public Sub ConvertToLetterNamesColumnsPastAZ()
        ' Numbering starts at 1: 26 is Z, 27 is AA, 52 is AZ, so 53 = 2 × 26 + 1 gives BA.
        Assert.Equal("BA", SpreadTools.ConvertToLetter(53))
    End Sub

    <Fact>
    Public Sub ColumnSumsCountNegativeNumbers()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(6, 1, spread)
        sheet.Cells(1, 0).Value = 10.0
        sheet.Cells(2, 0).Value = -4.0

        ' Only rows 1 and 2 hold values, and 10 + (−4) = 6. Negatives are subtracted, and empty
        ' rows add nothing, in all three sums.
        Assert.Equal(6.0, SpreadTools.MakeColSum(sheet, 0))
        Assert.Equal(6.0, SpreadTools.MakeColSumNull(sheet, 0))
        Assert.Equal(6.0, SpreadTools.MakeColSumSpez(sheet, 0, 3, 1))
    End Sub

    <Fact>
    Public Sub AddSummenInsertsASubtotalPerGroupAndOneGrandTotal()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(6, 3, spread)
        ' Group totals: A is 1 + 2 = 3, B is 10 + 20 + 30 = 60, C is 100. The grand total is 163.
        Dim groups = {"B", "A", "C", "B", "A", "B"}
        Dim amounts = {10.0, 1.0, 100.0, 20.0, 2.0, 30.0}
        For i = 0 To 5
            sheet.Cells(i, 1).Value = groups(i)
            sheet.Cells(i, 2).Value = amounts(i)
        Next
        ' A single level that groups on column 1. Its subtotal rows get the label "ZS" in column
        ' 0.
        Dim levels As New SortedList(Of Integer, SpreadTools.Zwischensumme) From {
            {0, New SpreadTools.Zwischensumme(1, "", "ZS", Drawing.Color.Empty, Drawing.Color.Empty, Nothing, Nothing)}}

        ' A second pass must rebuild the same layout rather than add a second set of subtotals.
        ' The row count, six data rows plus three subtotals plus one grand total, shows it does.
        For pass = 1 To 2
            Assert.True(SpreadTools.AddSummen(spread, sheet, {2}, {SpreadTools.ESummenArt.Summe}, False, Drawing.Color.Empty, Drawing.Color.Empty,
                                              Nothing, Nothing, 0, "", levels))
        Next

        ' A, A, subtotal A, B, B, B, subtotal B, C, subtotal C, grand total: the second pass
        ' rebuilt the same rows, and the rows pushed down by a subtotal get theirs too.
        Assert.Equal(10, sheet.RowCount)
        Assert.Equal({"ZS", "ZS", "ZS"}, {sheet.Cells(2, 0).Text, sheet.Cells(6, 0).Text, sheet.Cells(8, 0).Text})
        ' The rows come out sorted by group. The grand total 163 is the sum of the data rows only,
        ' so the subtotals are not counted twice.
        Assert.Equal({3.0, 60.0, 100.0, 163.0}, {CDbl(sheet.Cells(2, 2).Value), CDbl(sheet.Cells(6, 2).Value), CDbl(sheet.Cells(8, 2).Value), CDbl(sheet.Cells(9, 2).Value)})
    End Sub

    <Fact>
    Public Sub AddSummenWithTwoLevelsGivesEachGroupOfEachLevelOneSubtotal()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(4, 4, spread)
        Dim outer = {"y", "x", "x", "x"}
        Dim inner = {"1", "2", "1", "1"}
        ' Group x holds 4 under inner "2", and 1 and 2 under inner "1". Group y holds 8 under "1".
        ' So x/1 is 3, x/2 is 4, x is 7, y/1 and y are both 8, and the grand total is 15.
        Dim amounts = {8.0, 4.0, 1.0, 2.0}
        For i = 0 To 3
            sheet.Cells(i, 1).Value = outer(i)
            sheet.Cells(i, 2).Value = inner(i)
            sheet.Cells(i, 3).Value = amounts(i)
        Next
        ' Level 0 groups on column 1 with label "ZS1". Level 1 groups on column 2 with label
        ' "ZS2".
        Dim levels As New SortedList(Of Integer, SpreadTools.Zwischensumme) From {
            {0, New SpreadTools.Zwischensumme(1, "", "ZS1", Drawing.Color.Empty, Drawing.Color.Empty, Nothing, Nothing)},
            {1, New SpreadTools.Zwischensumme(2, "", "ZS2", Drawing.Color.Empty, Drawing.Color.Empty, Nothing, Nothing)}}

        Assert.True(SpreadTools.AddSummen(spread, sheet, {3}, {SpreadTools.ESummenArt.Summe}, False, Drawing.Color.Empty, Drawing.Color.Empty,
                                          Nothing, Nothing, 0, "", levels))

        ' x/1, x/1, subtotal x/1, x/2, subtotal x/2, subtotal x, y/1, subtotal y/1, subtotal y,
        ' grand total.
        Assert.Equal(10, sheet.RowCount)
        ' Inner subtotals carry ZS2 and outer subtotals ZS1. The data rows and the grand total row
        ' carry an empty label.
        Assert.Equal({"", "", "ZS2", "", "ZS2", "ZS1", "", "ZS2", "ZS1", ""}, Enumerable.Range(0, 10).Select(Function(r) sheet.Cells(r, 0).Text).ToArray())
        Assert.Equal({3.0, 4.0, 8.0, 15.0}, {CDbl(sheet.Cells(2, 3).Value), CDbl(sheet.Cells(4, 3).Value), CDbl(sheet.Cells(7, 3).Value), CDbl(sheet.Cells(9, 3).Value)})
    End Sub

    <Fact>
    Public Sub GrandTotalOfVisibleRowsLeavesFilteredRowsOut()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(4, 2, spread)
        For i = 0 To 3
            ' Column 0 alternates A, B, A, B, and column 1 holds 1 to 4.
            sheet.Cells(i, 0).Value = If(i Mod 2 = 0, "A", "B")
            sheet.Cells(i, 1).Value = i + 1.0
        Next
        sheet.RowFilter = New HideRowFilter(sheet)
        ' Filtering column 0 on "A" hides rows 1 and 3.
        sheet.RowFilter.Filter(0, "A")

        ' Row 1 is one of the hidden B rows.
        Assert.True(SpreadTools.IsFiltered(sheet, 1, True))
        Assert.True(SpreadTools.Add_Gesamtsumme(spread, sheet, {1}, {SpreadTools.ESummenArt.Summe}, True, Drawing.Color.Empty, Drawing.Color.Empty,
                                                Nothing, Nothing, 0, ""))
        ' The total is appended as the new row 4 and holds only the visible rows: 1 + 3 = 4.
        Assert.Equal(4.0, sheet.Cells(4, 1).Value)
    End Sub

    <Fact>
    Public Sub AddNamedStyleKeepsTheFirstStyleOfAName()
        Dim spread As New FpSpread()
        ' The first style under this name has size 14 and a vertical and horizontal alignment, so
        ' it differs from the second one.
        Dim first = SpreadTools.CreateNamedStyleTextFromFont("Titel", 14.0F, CellVerticalAlignment.Center, CellHorizontalAlignment.Right)

        SpreadTools.AddNamedStyle(spread, "Titel", first)
        ' A second style under the same name is ignored, not swapped in.
        SpreadTools.AddNamedStyle(spread, "Titel", SpreadTools.CreateNamedStyleTextFromFont("Titel", 8.0F))

        Assert.Equal(1, spread.NamedStyles.Count)
        Assert.Same(first, spread.NamedStyles("Titel"))
        Assert.Equal(14.0F, first.Font.Size)
        ' The named style carries a text cell type.
        Assert.IsType(Of TextCellType)(first.CellType)
    End Sub

    <Fact>
    Public Sub AddDataRowFillsTheTaggedColumnsAndSkipsDeletedRows()
        Dim spread As FpSpread = Nothing
        ' No rows at first. Each column's Tag names the data column it takes its value from.
        Dim sheet = NewSheet(0, 2, spread)
        sheet.Columns(0).Tag = "Name"
        sheet.Columns(1).Tag = "Betrag"
        Dim table As New DataTable()
        table.Columns.Add("Name", GetType(String))
        ' No grid column is tagged "Intern", so that value is never copied.
        table.Columns.Add("Intern", GetType(Integer))
        table.Columns.Add("Betrag", GetType(Double))
        Dim row = table.Rows.Add("Meier", 3, 12.5)

        Assert.True(SpreadTools.AddDataRow(sheet, row, True, True))
        ' AcceptChanges makes the row unchanged, so Delete marks it Deleted. A still-Added row
        ' would instead be detached.
        table.AcceptChanges()
        row.Delete()
        ' A deleted row is rejected and adds no grid row.
        Assert.False(SpreadTools.AddDataRow(sheet, row, True, True))

        Assert.Equal(1, sheet.RowCount)
        Assert.Equal("Meier", sheet.Cells(0, 0).Value)
        Assert.Equal(12.5, sheet.Cells(0, 1).Value)
    End Sub
End Class
