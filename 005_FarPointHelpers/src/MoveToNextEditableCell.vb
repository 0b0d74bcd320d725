Imports FarPoint.Win.Spread

'-------------------------------------------------------------------------------------------    
'   MoveToNextEditableCell
'
'   Class to use in combination with FarPoint spread, to perform the action 
'   of moving the active cell to the next editable cell, without the use of
'   the keyboard.
'
'   Example:
'   your code:      fpSpread1.ActionMap.Put(Keys.None, New MoveToNextEditableCell())
'   run your code:  fpSpread1.PerformAction(new MoveToNextEditableCell())
'
'   Use as follows (Remark: running in a context menu item not tested yet):
'
'       Create your spread or init stuff
'       Add an actionmap item to your spread: fpSpread.ActionMap.Put(Keys.None, New MoveToNextEditableCell())
'       try actions like fpSpread1.PerformAction(New MoveToNextEditableCell())
'
'
'   Where IsEditable is a delegate for a function which accepts a cell and returns a boolean whether the cell will be editable or not.
'
'   Remark: when you only want to check column widths etc, you can leave the IsEditable thing away.
' 
'   Remark: instead of using fpSpread1.PerformAction(....), you could make a new class for a spread and have the PerformAction part in there...
'-------------------------------------------------------------------------------------------    
''' <summary>   Class to perform action of moving to active cell to the next cell on a FarPoint spread.
''' </summary>
''' <remarks>
''' Use as follows (Remark: running in a context menu item not tested yet):
''' <code>
''' Create your spread or init stuff
''' Add an actionmap item to your spread: fpSpread.ActionMap.Put(Keys.None, New MoveToNextEditableCell())
''' </code> </remarks>
Public Class MoveToNextEditableCell
    Inherits Action

#Region " Subclass EDirection "
    ''' <summary>
    ''' FirstRowsThenColumns is 0, the default value of the type; the constructors default to
    ''' FirstColumnsThenRows.
    ''' </summary>
    Public Enum EDirection
        FirstRowsThenColumns = 0
        FirstColumnsThenRows
    End Enum
#End Region

#Region " Delegate IsEditable "
    ''' <summary>
    ''' Returns True when the cell may become the active cell.
    ''' </summary>
    Public Delegate Function IsEditableDelegate(ByVal Cell As Cell) As Boolean
#End Region

#Region " Event Delegates "
    Public Delegate Sub OnWrapBlockEventHandler(ByVal Spread As FpSpread, ByVal Sheet As SheetView, ByVal LastCell As Cell)
    Public Delegate Sub OnNextBlockEventHandler(ByVal Spread As FpSpread, ByVal Sheet As SheetView, ByVal LastCell As Cell)
    Public Delegate Sub OnNextRowEventHandler(ByVal Spread As FpSpread, ByVal Sheet As SheetView, ByVal LastCell As Cell)
    Public Delegate Sub OnNextColumnEventHandler(ByVal Spread As FpSpread, ByVal Sheet As SheetView, ByVal LastCell As Cell)
    Public Delegate Sub OnNewCellActivatedEventHandler(ByVal Spread As FpSpread, ByVal Sheet As SheetView, ByVal NewCell As Cell, ByVal LastCell As Cell)
#End Region

#Region " Private Members "
    Private _Direction As EDirection
    ''' <summary>
    ''' Size of the raster in blocks: Width counts blocks across, Height blocks down.
    ''' </summary>
    Private _BlockRaster As Drawing.Size
    ''' <summary>
    ''' Size of one block in cells: Width columns, Height rows. An empty size means the whole
    ''' sheet.
    ''' </summary>
    Private _BlockSize As Drawing.Size

    Private _intBlockCount As Integer
    Private _intColumnsBetweenBlocks As Integer
    Private _intRowsBetweenBlocks As Integer
    Private _blnRaiseEventOnWrap As Boolean


    ''' <summary>
    ''' The shared IsEditable check is the default. Constructors replace it only with a
    ''' non-Nothing delegate.
    ''' </summary>
    Private _IsEditable As IsEditableDelegate = AddressOf IsEditable

#End Region

#Region " Public Events "
    Public Event OnWrapBlock As OnWrapBlockEventHandler
    Public Event OnNextBlock As OnNextBlockEventHandler
    Public Event OnNextRow As OnNextRowEventHandler
    Public Event OnNextColumn As OnNextColumnEventHandler
    Public Event OnNewCellActivated As OnNewCellActivatedEventHandler
#End Region

#Region " Properties "
    Private _NextCell As Cell
    ''' <summary>
    ''' Holds the target of the last successful move. It keeps its old value when no editable
    ''' cell is found.
    ''' </summary>
    Public Property NextCell As Cell
        Get
            Return _NextCell
        End Get
        Set(value As Cell)
            _NextCell = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This ignores blocks: it scans the row from column 0 and activates the first cell that
    ''' passes the editability check. A Nothing sheet, an empty sheet, a row outside 0 to
    ''' RowCount - 1 or a row with no editable cell leaves everything unchanged.
    ''' </summary>
    Public Sub JumpToFirstEditableCellInRow(ByVal Sheet As SheetView, ByVal Row As Integer)
        If Sheet Is Nothing Then Exit Sub
        With Sheet
            If .RowCount = 0 OrElse (Row < 0 Or Row > .RowCount - 1) Then Exit Sub
            For i = 0 To Sheet.ColumnCount - 1
                If _IsEditable(Sheet.Cells(Row, i)) Then
                    NextCell = Sheet.Cells(Row, i)
                    .SetActiveCell(Row, i)
                    Exit For
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' A cell counts as editable only when it is unlocked and its column is visible, unlocked
    ''' and wider than zero. And does not short-circuit, so all four parts are read.
    ''' </summary>
    Public Shared Function IsEditable(ByVal Cell As Cell) As Boolean
        Return Not Cell.Locked And Cell.Column.Visible And Not Cell.Column.Locked And Cell.Column.Width > 0
    End Function

    ''' <summary>
    ''' Any exception during the search ends the action without a move, and the layout is still
    ''' restored.
    ''' </summary>
    Public Overrides Sub PerformAction(ByVal sender As Object)
        ' Actions are invoked with the SpreadView as sender; any other sender is ignored.
        If Not TypeOf sender Is SpreadView Then Exit Sub
        If _IsEditable Is Nothing Then Exit Sub

        Dim Spread As FpSpread = DirectCast(sender, SpreadView).Owner
        ' Only the active sheet is searched.
        Dim ActiveSheet As SheetView = Spread.Sheets(Spread.ActiveSheetIndex)

        ' Layout stays suspended for the whole search. Finally resumes it only when it was not
        ' suspended on entry, so a caller's own suspension stays in force.
        Dim blnLayoutWasSuspended As Boolean = Spread.IsLayoutSuspended

        Dim LastCellAffectedByEventOnWrapBlock As Cell = Nothing
        Dim LastCellAffectedByEventOnNextBlock As Cell = Nothing
        Dim LastCellAffectedByEventOnNextRow As Cell = Nothing
        Dim LastCellAffectedByEventOnNextColumn As Cell = Nothing
        Dim blnWrapBlock, blnNextBlock, blnNextRow, blnNextColumn As Boolean

        Dim intBlockIndex As Integer
        Dim ptOffset As Point
        Dim celFirst As Cell
        Dim intCol, intRow As Integer

        Try
            ' After this, an empty block size is replaced by the sheet's column and row count;
            ' for example, 10 columns by 50 rows gives Size(10, 50). The value is kept in the
            ' field, so later changes to the sheet size are not picked up.
            If Not blnLayoutWasSuspended Then Spread.SuspendLayout()

            ' Init stuff
            If _BlockSize = Nothing OrElse _BlockSize.IsEmpty Then
                ' Set block size to all rows and columns available
                _BlockSize = New Drawing.Size(ActiveSheet.ColumnCount, ActiveSheet.RowCount)
            End If

            ' get current block, given current active cell 
            intBlockIndex = OffsetToBlockIndex(New Point(ActiveSheet.ActiveColumnIndex, ActiveSheet.ActiveRowIndex))

            ' Get offset of most left cell in block to compare row and column index with
            ptOffset = BlockIndexToOffset(intBlockIndex)

            ' Subtracting the block offset turns the active cell's sheet position into its
            ' position inside its block, so intCol and intRow are block-relative. Example:
            ' block offset (4,0) and active column 6 give column 2.
            celFirst = ActiveSheet.Cells(ActiveSheet.ActiveRowIndex - ptOffset.Y, ActiveSheet.ActiveColumnIndex - ptOffset.X)

            intCol = celFirst.Column.Index
            intRow = celFirst.Row.Index

            ' The loop stops without moving when the block and block-relative position return
            ' to this start.
            Dim intCurCol As Integer = intCol
            Dim intCurRow As Integer = intRow
            Dim intCurBlock As Integer = intBlockIndex

            Dim blnNewCell As Boolean = False
            Do
                ' Next column
                intCol += 1

                ' Step events are only flagged here and raised once a target is found. Each
                ' one fires at most once per action, however many rows or blocks are crossed,
                ' and every one receives celFirst as LastCell.
                LastCellAffectedByEventOnNextColumn = celFirst
                blnNextColumn = True

                ' Reached the end of the row in the block?
                If intCol >= _BlockSize.Width Then

                    ' This wraps to the next row inside the block. Example: with block width
                    ' 3, column 2 steps to 3, so the next try is column 0 of the next row.
                    intCol = 0
                    intRow = intRow + 1

                    LastCellAffectedByEventOnNextRow = celFirst
                    blnNextRow = True

                End If

                ' Reached the bottom of the block?
                If intRow >= _BlockSize.Height Then
                    ' A new block is entered at its own top-left cell.
                    intRow = 0
                    intCol = 0
                    intBlockIndex = intBlockIndex + 1

                    LastCellAffectedByEventOnNextBlock = celFirst
                    blnNextBlock = True

                End If

                ' Reached the end/bottom of the raster?
                If intBlockIndex > _intBlockCount Then
                    ' Signal the event 
                    intBlockIndex = 1
                    ' Block indexes are 1-based, so wrapping past _intBlockCount starts again
                    ' at block 1.
                    intRow = 0
                    intCol = 0

                    LastCellAffectedByEventOnWrapBlock = celFirst
                    blnWrapBlock = True

                End If

                ' Did we make a complete rotation through the available blocks and cells
                If intCol = intCurCol And intRow = intCurRow And intBlockIndex = intCurBlock Then
                    ' Leaving here keeps blnNewCell False, so no events are raised and the
                    ' active cell does not change.
                    Exit Do
                End If

                ' Get the offset of this block
                ptOffset = BlockIndexToOffset(intBlockIndex)

                ' Found new cell to go to
                If Me._IsEditable(ActiveSheet.Cells(intRow + ptOffset.Y, intCol + ptOffset.X)) Then
                    ' Adding the block offset converts back to sheet coordinates before the
                    ' check.
                    blnNewCell = True
                End If

            Loop Until blnNewCell

            ' found a new cell
            If blnNewCell Then
                NextCell = ActiveSheet.Cells(intRow + ptOffset.Y, intCol + ptOffset.X)

                ' trigger events if needed, depending on orientation.
                If blnNextColumn Then
                    ' Events fire in the order column, row, block, wrap. They all fire before
                    ' the active cell changes, so handlers still see the old active cell.
                    RaiseEvent OnNextColumn(Spread, ActiveSheet, LastCellAffectedByEventOnNextColumn)
                End If
                If blnNextRow Then
                    RaiseEvent OnNextRow(Spread, ActiveSheet, LastCellAffectedByEventOnNextRow)
                End If
                If blnNextBlock Then
                    RaiseEvent OnNextBlock(Spread, ActiveSheet, LastCellAffectedByEventOnNextBlock)
                End If
                If blnWrapBlock AndAlso _blnRaiseEventOnWrap Then
                    RaiseEvent OnWrapBlock(Spread, ActiveSheet, LastCellAffectedByEventOnWrapBlock)
                End If

                ' Set active cell to new cell.
                Dim celLast As Cell = ActiveSheet.ActiveCell
                ' NextCell is read again after the step events, so a handler that assigns
                ' NextCell changes where the active cell goes.
                ActiveSheet.SetActiveCell(NextCell.Row.Index, NextCell.Column.Index)
                ' Passes the new active cell and the one that was active before the move.
                RaiseEvent OnNewCellActivated(Spread, ActiveSheet, ActiveSheet.ActiveCell, celLast)
            End If

        Catch ex As Exception

        Finally
            ' Restore the spread
            If Not blnLayoutWasSuspended Then Spread.ResumeLayout()

        End Try

    End Sub

#Region " Functions to calculate the next cell "
    ''' <summary> Convert a block index to a zero-based offset. Ex. 1:(0,0)
    ''' </summary>
    ''' <param name="BlockIndex">Index, 1-based</param>
    ''' <returns></returns>
    Private Function BlockIndexToOffset(ByVal BlockIndex As Integer) As Point
        ' Block 1 skips every loop and stays at (0,0).
        Dim intHorizontalOffset As Integer = 0
        Dim intVerticalOffset As Integer = 0

        Select Case _Direction
            Case EDirection.FirstRowsThenColumns

                ' Each step past block 1 adds one block height plus the row gap. Past the last
                ' raster row the row offset restarts at 0 and the column offset grows by one
                ' block width plus the column gap.
                For i As Integer = 2 To BlockIndex
                    intVerticalOffset += _BlockSize.Height + _intRowsBetweenBlocks

                    ' Reached the end/bottom of the raster?
                    If intVerticalOffset >= _BlockRaster.Height * (_BlockSize.Height + _intRowsBetweenBlocks) Then
                        intVerticalOffset = 0
                        intHorizontalOffset += _BlockSize.Width + _intColumnsBetweenBlocks
                    End If
                Next
            Case EDirection.FirstColumnsThenRows

                For i As Integer = 2 To BlockIndex
                    intHorizontalOffset += _BlockSize.Width + _intColumnsBetweenBlocks

                    ' Reached the end/bottom of the raster?
                    If intHorizontalOffset >= _BlockRaster.Width * (_BlockSize.Width + _intColumnsBetweenBlocks) Then
                        intHorizontalOffset = 0
                        intVerticalOffset += _BlockSize.Height + _intRowsBetweenBlocks
                    End If
                Next
            Case Else
                For i As Integer = 2 To BlockIndex
                    intHorizontalOffset += _BlockSize.Width + _intColumnsBetweenBlocks

                    ' Reached the end/bottom of the raster?
                    If intHorizontalOffset >= _BlockRaster.Width * (_BlockSize.Width + _intColumnsBetweenBlocks) Then
                        intHorizontalOffset = 0
                        intVerticalOffset += _BlockSize.Height + _intRowsBetweenBlocks
                    End If
                Next
        End Select

        ' X is a column offset and Y a row offset, matching the (column, row) points used by
        ' the caller.
        Return New Point(intHorizontalOffset, intVerticalOffset)

    End Function

    ''' <summary> Convert a zero-based offset to a 1-based block index
    ''' </summary>
    ''' <param name="Offset"></param>
    ''' <returns></returns>
    Private Function OffsetToBlockIndex(ByVal Offset As Point) As Integer

        ' Returns the first block, 1 to _intBlockCount, whose bound covers the point in both
        ' axes, with X as column and Y as row. A point beyond every bound falls back to the
        ' last block. A raster with a zero side makes the count 0, and then 0 is returned.
        For i As Integer = 1 To _intBlockCount
            Dim ptOffset = BlockIndexToOffset(i)
            ptOffset.X = ptOffset.X + (_BlockSize.Width + _intColumnsBetweenBlocks) - 1
            ptOffset.Y = ptOffset.Y + (_BlockSize.Height + _intRowsBetweenBlocks) - 1

            If Offset.X <= ptOffset.X And Offset.Y <= ptOffset.Y Then
                Return i
            End If
        Next

        Return _intBlockCount

    End Function

#End Region

#Region " Constructors "
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Defaults are FirstColumnsThenRows, a 1 by 1 raster, one block and no gaps.
        ' _BlockSize stays empty, so the first PerformAction sizes it to the sheet.
        MyBase.New()

        ' default criteria: first columns then rows etc.
        _Direction = EDirection.FirstColumnsThenRows

        _BlockRaster = New Size(1, 1)

        _intBlockCount = 1
        _intRowsBetweenBlocks = 0
        _intColumnsBetweenBlocks = 0

        _blnRaiseEventOnWrap = False

    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="RaiseEventOnWrap">Flag for the OnWrapBlock event. Default: False</param>
    ''' <remarks> Default criteria: first columns then rows</remarks>
    Public Sub New(ByVal RaiseEventOnWrap As Boolean)
        ' Nothing as BlockSize is the empty Size, so the block is sized to the sheet on first
        ' use.
        Me.New(EDirection.FirstColumnsThenRows, New Size(1, 1), Nothing, RaiseEventOnWrap, AddressOf IsEditable)
    End Sub

    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="RaiseEventOnWrap">Flag for the OnWrapBlock event. Default: False</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal RaiseEventOnWrap As Boolean, ByVal IsEditable As IsEditableDelegate)
        Me.New(EDirection.FirstColumnsThenRows, New Size(1, 1), Nothing, RaiseEventOnWrap, IsEditable)
    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="Direction">Enum to set the direction.</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Direction As EDirection, ByVal IsEditable As IsEditableDelegate)
        Me.New(Direction, New Size(1, 1), Nothing, IsEditable)
    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="Direction">Enum to set the direction.</param>
    ''' <param name="RaiseEventOnWrap">Flag for the OnWrapBlock event. Default: False</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Direction As EDirection, ByVal RaiseEventOnWrap As Boolean, ByVal IsEditable As IsEditableDelegate)
        Me.New(Direction, New Size(1, 1), Nothing, RaiseEventOnWrap, IsEditable)
    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="Direction">Enum to set the direction.  
    ''' </param>
    ''' <param name="BlockRaster">Size of the raster in number of blocks Default: 1x1</param>
    ''' <param name="BlockSize">Size of the block (to be active) in cells.</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Direction As EDirection, ByVal BlockRaster As Size, ByVal BlockSize As Size, ByVal IsEditable As IsEditableDelegate)
        Me.New(Direction, BlockRaster, BlockSize, 0, 0, False, IsEditable)
    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="Direction">Enum to set the direction.  
    ''' </param>
    ''' <param name="BlockRaster">Size of the raster in number of blocks Default: 1x1</param>
    ''' <param name="BlockSize">Size of the block (to be active) in cells.</param>
    ''' <param name="RaiseEventOnWrap">Flag for the OnWrapBlock event. Default: False</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Direction As EDirection, ByVal BlockRaster As Size, ByVal BlockSize As Size, ByVal RaiseEventOnWrap As Boolean, ByVal IsEditable As IsEditableDelegate)
        Me.New(Direction, BlockRaster, BlockSize, 0, 0, RaiseEventOnWrap, IsEditable)
    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="Direction">Enum to set the direction.  
    ''' </param>
    ''' <param name="BlockRaster">Size of the raster in number of blocks Default: 1x1</param>
    ''' <param name="BlockSize">Size of the block (to be active) in cells.</param>
    ''' <param name="RowsBetweenBlocks">Number of rows between blocks Default: 0</param>
    ''' <param name="ColumnsBetweenBlocks">Number of columns between blocks Default: 0</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Direction As EDirection, ByVal BlockRaster As Size, ByVal BlockSize As Size, ByVal RowsBetweenBlocks As Integer, ByVal ColumnsBetweenBlocks As Integer, ByVal IsEditable As IsEditableDelegate)
        Me.New(Direction, BlockRaster, BlockSize, RowsBetweenBlocks, ColumnsBetweenBlocks, False, IsEditable)
    End Sub
    ''' <summary> Create an instance of the Action
    ''' </summary>
    ''' <param name="Direction">Enum to set the direction.  
    ''' </param>
    ''' <param name="BlockRaster">Size of the raster in number of blocks</param>
    ''' <param name="BlockSize">Size of the block (to be active) in cells</param>
    ''' <param name="RowsBetweenBlocks">Number of rows between blocks</param>
    ''' <param name="ColumnsBetweenBlocks">Number of columns between blocks</param>
    ''' <param name="RaiseEventOnWrap">Flag for the OnWrapBlock event</param>
    ''' <param name="IsEditable">Set to a reference to the function which checks whether a cell is editable
    '''     or not. When editability is to be checked outside the function, leave out or set to Nothing.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Direction As EDirection, ByVal BlockRaster As Size, ByVal BlockSize As Size, ByVal RowsBetweenBlocks As Integer, ByVal ColumnsBetweenBlocks As Integer, ByVal RaiseEventOnWrap As Boolean, ByVal IsEditable As IsEditableDelegate)
        ' Runs the defaults first. Every field except the delegate is then overwritten.
        Me.New()

        _Direction = Direction

        _BlockRaster = BlockRaster

        ' Example: a 3 by 2 raster gives 6 blocks.
        _intBlockCount = BlockRaster.Width * BlockRaster.Height

        _BlockSize = BlockSize

        _intRowsBetweenBlocks = RowsBetweenBlocks
        _intColumnsBetweenBlocks = ColumnsBetweenBlocks

        _blnRaiseEventOnWrap = RaiseEventOnWrap

        ' Nothing keeps the shared IsEditable check, so _IsEditable is never Nothing after
        ' construction.
        If IsEditable IsNot Nothing Then
            _IsEditable = IsEditable
        End If

    End Sub

#End Region

End Class
