Imports FarPoint.Win.Spread
Imports FarPointHelpers
Imports Xunit

Public Class MoveToNextEditableCellTests

    <Fact>
    Public Sub PerformActionSkipsLockedCellsAndColumnsThenWrapsToTheNextRow()
        Dim spread As FpSpread = Nothing
        Dim sheet = NewSheet(2, 4, spread)
        sheet.Cells(0, 1).Locked = True
        sheet.Columns(2).Locked = True
        Dim action As New MoveToNextEditableCell()

        action.PerformAction(spread.GetRootWorkbook())
        Assert.Equal({0, 3}, {sheet.ActiveRowIndex, sheet.ActiveColumnIndex})

        action.PerformAction(spread.GetRootWorkbook())
        Assert.Equal({1, 0}, {sheet.ActiveRowIndex, sheet.ActiveColumnIndex})
    End Sub
End Class
