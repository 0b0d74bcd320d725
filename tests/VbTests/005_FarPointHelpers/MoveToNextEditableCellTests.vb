Imports FarPoint.Win.Spread
Imports FarPointHelpers
Imports Xunit

Public Class MoveToNextEditableCellTests

    <Fact>
    Public Sub PerformActionSkipsLockedCellsAndColumnsThenWrapsToTheNextRow()
        Dim spread As FpSpread = Nothing
        ' Two rows by four columns. The locks leave only columns 0 and 3 editable in the first
        ' row, and columns 0, 1 and 3 in the second.
        Dim sheet = NewSheet(2, 4, spread)
        sheet.Cells(0, 1).Locked = True
        sheet.Columns(2).Locked = True
        Dim action As New MoveToNextEditableCell()

        ' From the start cell, one move skips the locked cell in column 1 and the locked column 2.
        action.PerformAction(spread.GetRootWorkbook())
        Assert.Equal({0, 3}, {sheet.ActiveRowIndex, sheet.ActiveColumnIndex})

        ' From the last column, the next move wraps to the first column of the next row.
        action.PerformAction(spread.GetRootWorkbook())
        Assert.Equal({1, 0}, {sheet.ActiveRowIndex, sheet.ActiveColumnIndex})
    End Sub

    <Fact>
    Public Sub PerformActionGoesOnToTheNextBlockOfTheRaster()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(2, 4, spread)
        sheet.Columns(1).Locked = True
        sheet.Cells(1, 0).Locked = True
        ' In the first two columns, cells (0,1), (1,0) and (1,1) are all locked. The move
        ' therefore leaves that block and lands on the first cell of the next block, in column 2.
        Dim action As New MoveToNextEditableCell(MoveToNextEditableCell.EDirection.FirstColumnsThenRows, New Drawing.Size(2, 1), New Drawing.Size(2, 2), Nothing)

        action.PerformAction(spread.GetRootWorkbook())
        Assert.Equal({0, 2}, {sheet.ActiveRowIndex, sheet.ActiveColumnIndex})
    End Sub
End Class
