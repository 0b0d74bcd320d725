' Gathers shared helpers for FarPoint Spread sheets: typed reading and writing of cell values,
' named text styles, visible widths and heights, active-row scrolling and selection, print setup
' and column sums. The SetValue overloads dispatch on the value's type. With suppression on, they
' turn zero, empty text, Guid.Empty and boundary dates into empty cells. The GetValue and
' ReadValue overloads check the sheet bounds, parse the cell and fall back to a default. Totals
' are coordinated through row tags: AddSummen first removes rows tagged SpreadToolsZS or
' SpreadToolsGS, sorts by the subtotal columns, has InsertZwischensumme insert SpreadToolsZS rows
' with relative SUM or AVERAGE formulas, and then appends a SpreadToolsGS row with computed
' values, while Add_Gesamtsumme only adds or refreshes that last row. ClearRows and the summary
' methods suspend the control's layout only when the caller has not already done so, and resume it
' only in that case.
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Layouts
Imports FarPoint.CalcEngine

''' <summary>
''' Has only Shared members and two nested types, so it is used without an instance; the nested
''' Zwischensumme describes one subtotal level for AddSummen and InsertZwischensumme.
''' </summary>
Public Class SpreadTools

    ''' <summary>
    ''' Falls back step by step from the cell's font to its column's font, the control's font and
    ''' the sheet's default style font, stopping at the first that is not Nothing. Because every
    ''' step uses ?., a Nothing cell or sheet makes its steps yield Nothing instead of throwing, and
    ''' if every step yields Nothing the result is Nothing.
    ''' </summary>
    Public Shared Function GetCellFont(SheetView As SheetView, Cell As Cell) As Font
        GetCellFont = Cell?.Font
        If GetCellFont Is Nothing Then GetCellFont = Cell?.Column?.Font
        If GetCellFont Is Nothing Then GetCellFont = SheetView?.FpSpread?.Font
        If GetCellFont Is Nothing Then GetCellFont = SheetView?.DefaultStyle?.Font
    End Function
    ''' <summary>
    ''' Adds the style only when no style of the same name is registered yet, so calling it again
    ''' with the same name keeps the first style and silently drops the new one.
    ''' </summary>
    Public Shared Sub AddNamedStyle(FpSpread As FpSpread, StyleName As String, NamedStyle As NamedStyle)
        Try
            ' NamedStyles is enumerated as Object and cast back to NamedStyle so LINQ can filter
            ' it by Name; a count of zero means the name is free.
            If (From style In FpSpread.NamedStyles.Cast(Of Object)
                Let e = CType(style, NamedStyle)
                Where e.Name = StyleName
                Select e).Count = 0 Then FpSpread.NamedStyles.Add(NamedStyle)
        Catch ex As Exception
            ' Any failure, such as a Nothing control, is reported in an error message box rather
            ' than passed to the caller.
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "CreateNamedStyles (Text)"
    ''' <summary>
    ''' The emSize overloads build a regular font in the family of Control.DefaultFont at the given
    ''' size; overloads without alignment use General for both directions, and those without a color
    ''' use red for the note indicator.
    ''' </summary>
    Public Shared Function CreateNamedStyleTextFromFont(StyleName As String, emSize As Single) As NamedStyle
        Dim font As Font = New Font(Control.DefaultFont.FontFamily.Name, emSize, FontStyle.Regular)
        Return CreateNamedStyleTextFromFont(StyleName, font, CellVerticalAlignment.General, CellHorizontalAlignment.General, Color.Red)
    End Function

    Public Shared Function CreateNamedStyleTextFromFont(StyleName As String, Font As Font) As NamedStyle
        Return CreateNamedStyleTextFromFont(StyleName, Font, CellVerticalAlignment.General, CellHorizontalAlignment.General, Color.Red)
    End Function

    Public Shared Function CreateNamedStyleTextFromFont(StyleName As String, emSize As Single, VerticalAlignment As CellVerticalAlignment, HorizontalAlignment As CellHorizontalAlignment) As NamedStyle
        Dim font As Font = New Font(Control.DefaultFont.FontFamily.Name, emSize, FontStyle.Regular)
        Return CreateNamedStyleTextFromFont(StyleName, font, VerticalAlignment, HorizontalAlignment, Color.Red)
    End Function

    Public Shared Function CreateNamedStyleTextFromFont(StyleName As String, Font As Font,
        VerticalAlignment As CellVerticalAlignment, HorizontalAlignment As CellHorizontalAlignment) As NamedStyle
        Return CreateNamedStyleTextFromFont(StyleName, Font, VerticalAlignment, HorizontalAlignment, Color.Red)
    End Function

    Public Shared Function CreateNamedStyleTextFromFont(StyleName As String, emSize As Single,
        VerticalAlignment As CellVerticalAlignment, HorizontalAlignment As CellHorizontalAlignment, NoteIndicatorColor As Color) As NamedStyle
        Dim font As Font = New Font(Control.DefaultFont.FontFamily.Name, emSize, FontStyle.Regular)
        Return CreateNamedStyleTextFromFont(StyleName, font, VerticalAlignment, HorizontalAlignment, NoteIndicatorColor)
    End Function

    ''' <summary>
    ''' Every other overload ends here. The one TextCellType instance serves as both the editor cell
    ''' type and the renderer of the style.
    ''' </summary>
    Public Shared Function CreateNamedStyleTextFromFont(StyleName As String, Font As Font,
        VerticalAlignment As CellVerticalAlignment, HorizontalAlignment As CellHorizontalAlignment, NoteIndicatorColor As Color) As NamedStyle
        ' Sharing one instance means later changes to the style's CellType object also change how
        ' it is drawn.
        Dim textCell = New TextCellType()
        Return New NamedStyle(StyleName) With {.CellType = textCell, .NoteIndicatorColor = NoteIndicatorColor,
                                               .Renderer = textCell, .Font = Font,
                                               .VerticalAlignment = VerticalAlignment,
                                               .HorizontalAlignment = HorizontalAlignment}
    End Function
#End Region

    ''' <summary>
    ''' Turns a 1-based column number into letters: 1 gives "A", 26 gives "Z", 27 gives "AA", 52
    ''' gives "AZ", 53 gives "BA" and so on up to 702, "ZZ". 0 gives an empty string.
    ''' </summary>
    Public Shared Function ConvertToLetter(ColumnIndex As Integer) As String
        Dim iAlpha As Integer
        Dim iRemainder As Integer
        Dim strFinally As String
        ' Works with the 1-based index: for 28, iAlpha = 27 \ 26 = 1 and iRemainder = 28 - 26 = 2,
        ' giving "A" then "B", so "AB".
        iAlpha = (ColumnIndex - 1) \ 26
        iRemainder = (ColumnIndex - (iAlpha * 26))
        strFinally = String.Empty
        If (iAlpha > 0) Then
            ' Character code 64 + 1 is "A", so 1 maps to A and 26 to Z; a second letter appears
            ' only once iAlpha is at least 1, that is, from 27 on.
            strFinally = Chr(iAlpha + 64)
        End If
        If (iRemainder > 0) Then
            strFinally = strFinally & Chr(iRemainder + 64)
        End If
        ConvertToLetter = strFinally
    End Function

    ''' <summary>
    ''' Assigns the same cursor to every value of the CursorType enumeration, so the pointer looks
    ''' the same over cells, headers, splitters and all other areas the control distinguishes.
    ''' </summary>
    Public Shared Sub SetCursor(FpSpread As FpSpread, Cursor As Cursor)
        For Each [type] As CursorType In [Enum].GetValues(GetType(CursorType))
            FpSpread.SetCursor([type], Cursor)
        Next [type]
    End Sub

    ''' <summary>
    ''' Sums the widths of columns that GetColumnVisible reports as visible; hidden columns add
    ''' nothing, so the result is the width that the columns take on screen at zoom 1.
    ''' </summary>
    Public Shared Function WidthOfVisibleColumns(SheetView As SheetView) As Single
        WidthOfVisibleColumns = 0.0F

        For Each Column As Column In SheetView.Columns
            If SheetView.GetColumnVisible(Column.Index) Then WidthOfVisibleColumns += Column.Width
        Next
    End Function

    ''' <summary>
    ''' Row counterpart of WidthOfVisibleColumns: only rows reported visible by GetRowVisible add
    ''' their height.
    ''' </summary>
    Public Shared Function HeightOfVisibleRows(SheetView As SheetView) As Single
        HeightOfVisibleRows = 0.0F

        For Each Row As Row In SheetView.Rows
            If SheetView.GetRowVisible(Row.Index) Then HeightOfVisibleRows += Row.Height
        Next
    End Function

    ''' <summary>
    ''' Returns the width of a cell including every visible column of the span it belongs to; a
    ''' Nothing sheet or cell gives 0.
    ''' </summary>
    Public Shared Function CellWidth(SheetView As SheetView, Cell As Cell) As Single
        If SheetView Is Nothing Or Cell Is Nothing Then Return 0
        Dim iWidth As Single = 0

        ' From here, runtime errors are skipped instead of raised, so no exception reaches the
        ' caller and the width summed so far is what comes back.
        On Error Resume Next
        ' For a cell spanning columns 2 to 4 of width 60 each with column 3 hidden, the loop adds
        ' columns 2 and 4, giving 120.
        Dim CellRange As CellRange = SheetView.GetSpanCell(Cell.Row.Index, Cell.Column.Index)
        For iColumn = CellRange.Column To CellRange.Column + CellRange.ColumnCount - 1
            Dim Column As Column = SheetView.Columns(iColumn)
            If Column.Visible Then
                iWidth += Column.Width
            End If
        Next
        Return iWidth
    End Function

    ''' <summary>
    ''' Grows or shrinks one column by the gap between the width of the first viewport and the total
    ''' width of visible columns: with a viewport of 500 and visible columns of 420, the column
    ''' gains 80; with 560 it loses 60.
    ''' </summary>
    Public Shared Sub ExpandColumn(FpSpread As FpSpread, SheetView As SheetView, ColumnIndexToResize As Integer)
        Dim Column As Column = SheetView.Columns(ColumnIndexToResize)
        Column.Width += ((FpSpread.GetViewportRectangle(0, 0)).Width - WidthOfVisibleColumns(SheetView))
    End Sub

    ''' <summary>
    ''' None starts at 1 because the value is used as the 1-based index of Choose, which maps None,
    ''' Up and Down to the row offsets 0, -1 and +1.
    ''' </summary>
    Public Enum EDirection
        None = 1
        Up
        Down
    End Enum

    Public Shared Sub ManuallyScrollSpread(FpSpread As FpSpread, Row As Integer)
        ManuallyScrollSpread(FpSpread, Row, Nothing, Nothing)
    End Sub

    Public Shared Sub ManuallyScrollSpread(FpSpread As FpSpread, Direction As EDirection)
        ManuallyScrollSpread(FpSpread, Direction, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Moves the active row to the given index, clamped to the sheet, then runs the direction
    ''' overload with None so buttons, scrolling and selection are updated for that row without
    ''' moving it again.
    ''' </summary>
    Public Shared Sub ManuallyScrollSpread(FpSpread As FpSpread, Row As Integer,
                                           ButtonScrollUp As Control, ButtonScrollDown As Control)
        On Error Resume Next
        With FpSpread.Sheets(FpSpread.ActiveSheetIndex)
            ' Clamps into 0 to RowCount - 1: with 10 rows a request for 15 becomes 9 and -3
            ' becomes 0.
            .ActiveRowIndex = Math.Max(0, Math.Min(.RowCount - 1, Row))
            ManuallyScrollSpread(FpSpread, EDirection.None, ButtonScrollUp, ButtonScrollDown)
        End With
    End Sub

    Public Shared Sub ManuallyScrollSpread(FpSpread As FpSpread, Direction As EDirection,
                                           ButtonScrollUp As Control, ButtonScrollDown As Control)
        On Error Resume Next
        ManuallyScrollSpread(FpSpread, FpSpread.Sheets(FpSpread.ActiveSheetIndex), Direction, ButtonScrollUp, ButtonScrollDown)
    End Sub

    ''' <summary>
    ''' Moves the active row one step in the given direction, clamped to the sheet, then enables the
    ''' optional buttons, scrolls the row to the top of the first row viewport and selects it.
    ''' Errors are skipped, not raised.
    ''' </summary>
    Public Shared Sub ManuallyScrollSpread(FpSpread As FpSpread, SheetView As SheetView, Direction As EDirection,
                                           ButtonScrollUp As Control, ButtonScrollDown As Control)

        On Error Resume Next
        ' Choose picks by position: Up (2) gives -1 and Down (3) gives +1, so from row 4 Up goes
        ' to 3; None (1) keeps row 4.
        Dim iRow = SheetView.ActiveRowIndex + CInt(Choose(Direction, 0, -1, 1))

        iRow = Math.Max(0, Math.Min(SheetView.RowCount - 1, iRow))
        SheetView.ActiveRowIndex = iRow
        ' Each button is enabled only while there is still room to move that way: Up is disabled
        ' on row 0 and Down on the last row. Nothing buttons are left alone.
        If ButtonScrollUp IsNot Nothing Then ButtonScrollUp.Enabled = (iRow > 0)
        If ButtonScrollDown IsNot Nothing Then ButtonScrollDown.Enabled = (iRow < SheetView.RowCount - 1)

        ' Positions the row at the top of row viewport 0 so the newly active row is visible.
        FpSpread.ShowRow(0, iRow, VerticalPosition.Top)

        ' Adds the whole row to the selection and makes it active again.
        SelectRow(SheetView, iRow, True)
    End Sub

    Public Shared Sub ClearRows(FpSpread As FpSpread)
        If FpSpread IsNot Nothing Then ClearRows(FpSpread, FpSpread.ActiveSheet)
    End Sub

    Public Shared Sub ClearRows(FpSpread As FpSpread, SheetViewIndex As Integer)
        If FpSpread IsNot Nothing AndAlso SheetViewIndex < FpSpread.Sheets.Count Then ClearRows(FpSpread, FpSpread.Sheets(SheetViewIndex))
    End Sub

    ''' <summary>
    ''' Removes every row of the sheet by setting RowCount to 0; nothing happens if either argument
    ''' is Nothing.
    ''' </summary>
    Public Shared Sub ClearRows(FpSpread As FpSpread, SheetView As SheetView)
        If FpSpread Is Nothing OrElse SheetView Is Nothing Then Exit Sub
        ' The caller's suspend state is remembered so the layout is resumed only if this method
        ' suspended it, leaving an outer suspension intact.
        Dim blnIsLayoutSuspended = FpSpread.IsLayoutSuspended

        On Error Resume Next
        If Not blnIsLayoutSuspended Then FpSpread.SuspendLayout()
        SheetView.RowCount = 0
        If Not blnIsLayoutSuspended Then FpSpread.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Passes each of the four images to the view under a fixed image index; a Nothing view is
    ''' ignored.
    ''' </summary>
    Public Shared Sub SetSpreadFilterIcons(SpreadView As SpreadView, FilterActive As Image, FilterActiveDisabled As Image,
                                           FilterInactive As Image, FilterInactiveDisabled As Image)
        If SpreadView IsNot Nothing Then
            SpreadView.SetImage(10, FilterActive)
            SpreadView.SetImage(11, FilterActiveDisabled)
            SpreadView.SetImage(8, FilterInactive)
            SpreadView.SetImage(9, FilterInactiveDisabled)
        End If
    End Sub

    ''' <summary>
    ''' Applies the icons to the root workbook view of the control, so callers with only the
    ''' FpSpread need not look up the view.
    ''' </summary>
    Public Shared Sub SetSpreadFilterIcons(FpSpread As FpSpread, FilterActive As Image, FilterActiveDisabled As Image,
                                           FilterInactive As Image, FilterInactiveDisabled As Image)
        If FpSpread IsNot Nothing Then SetSpreadFilterIcons(FpSpread.GetRootWorkbook(), FilterActive, FilterActiveDisabled,
                                                            FilterInactive, FilterInactiveDisabled)
    End Sub

    ''' <summary>
    ''' Selects how a column is summarised: Summe adds the values, while Durchschnitt divides the
    ''' sum by the number of numeric values, or uses AVERAGE in subtotal formulas.
    ''' </summary>
    Public Enum ESummenArt
        Summe = 0
        Durchschnitt = 1
    End Enum

    '***************************************************************************************************************
    'Mit def. Gruppe:
    '   Das Formelfeld sollte ein BooelanCellType sein!
    Public Shared Function Add_Gesamtsumme(FpSpread As FpSpread, SheetView As SheetView, Cols() As Integer, Art() As ESummenArt,
                    OnlyVisible As Boolean, BackColor As Color, ForeColor As Color, Font As Font, Border As ComplexBorder,
                    ZeilentypCol As Integer, ZeilenTypString As String,
                    Optional ColException As Integer = -1, Optional Kennzeichen As String() = Nothing) As Boolean

        '   Returns True if the summary line was successfully created.
        Dim Zwischensummen = New List(Of Double())
        ' Summe and AnzahlWerte run in parallel with Cols: entry i holds the running sum and the
        ' count of numeric values for column Cols(i).
        Dim Summe() As Double
        Dim AnzahlWerte() As Double
        Dim iZeile As Integer
        Dim iCols As Integer
        Dim blnOK As Boolean

        ' Adds up the chosen columns over all counted rows and writes the results into a last row
        ' tagged SpreadToolsGS, appending that row unless the last row already has the tag.
        ' Returns False for bad arguments or when an exception is caught.
        Add_Gesamtsumme = False
        ' Cols and Art must be non-empty and of equal length, because Art(i) says how Cols(i) is
        ' summarised.
        If FpSpread Is Nothing OrElse Cols Is Nothing OrElse Cols.Length = 0 OrElse Art Is Nothing OrElse Art.Length <> Cols.Length OrElse SheetView Is Nothing Then Exit Function

        ' Remembered so that only a suspension made here is resumed at the end.
        Dim blnIsLayoutSuspended = FpSpread.IsLayoutSuspended

        If Not blnIsLayoutSuspended Then FpSpread.SuspendLayout()

        ReDim Summe(Cols.Length - 1)
        ReDim AnzahlWerte(Cols.Length - 1)
        For Index = 0 To Summe.Length - 1
            Summe(Index) = 0
            AnzahlWerte(Index) = 0
        Next

        Try
            Dim blnVorherGesamtsummeVorhanden As Boolean

            '   Checks whether the current row has already been used as a row containing the total.
            For iZeile = 0 To SheetView.RowCount - 1
                'check for filter
                If SheetView.RowFilter Is Nothing Then
                    ' Without a row filter, every row is considered at first.
                    blnOK = True
                Else
                    ' A row counts if the filter keeps it or if OnlyVisible is False; with
                    ' OnlyVisible False even filtered-out rows are added up.
                    blnOK = Not SheetView.RowFilter.IsRowFilteredOut(iZeile) Or Not OnlyVisible
                End If
                If blnOK Then
                    ' Row tags in the row header mark rows written by these helpers; the
                    ' grand-total row never counts towards its own total.
                    If SheetView.RowHeader.Rows(iZeile).Tag IsNot Nothing Then
                        If SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsGS" Then
                            blnOK = False
                        ElseIf SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsZS" Then
                            blnOK = False

                            '   PROBLEM:        Don't add anything to the sum if this is a summary row.
                            '   GELÖST:         Nicht aufsummieren, wenn es schon eine Zwischensumme ist!

                            '   NOTE:           don't consider DEFINED GROUPS
                            Dim FlagOK As Boolean = True
                            ' FlagOK is True, so this reads as: ColException is not -1,
                            ' Kennzeichen is not Nothing and Kennzeichen has entries. AndAlso
                            ' stops before Length when Kennzeichen is Nothing.
                            If FlagOK <> (ColException = -1) AndAlso
                                FlagOK <> (Kennzeichen Is Nothing) AndAlso
                                FlagOK <> (Kennzeichen.Length = 0) Then
                                Dim strAusnahme As String = String.Empty
                                ' A cell with no value throws in ToString and leaves strAusnahme
                                ' empty, so it then matches only an empty entry of Kennzeichen.
                                Try
                                    strAusnahme = SheetView.Cells(iZeile, ColException).Value.ToString
                                Catch ex As Exception
                                    'Nothing
                                End Try
                                ' A subtotal row is counted after all when its ColException cell
                                ' text equals one of the Kennzeichen entries exactly.
                                For iKeys = Kennzeichen.GetLowerBound(0) To Kennzeichen.GetUpperBound(0)
                                    If Kennzeichen(iKeys) = strAusnahme Then
                                        blnOK = True
                                        Exit For
                                    End If
                                Next iKeys
                            End If
                        End If
                    End If
                End If

                If blnOK Then
                    For iCols = 0 To Cols.Length - 1
                        ' Only values whose text parses as a Double under the current culture
                        ' count; text such as "x" and empty cells are skipped and do not raise the
                        ' count.
                        Dim Value = SheetView.Cells(iZeile, Cols(iCols)).Value
                        Dim dblValue As Double

                        ' For values 4, "x" and 6 the sum becomes 10 with a count of 2, so an
                        ' average would be 5.
                        If Value IsNot Nothing AndAlso Double.TryParse(Value.ToString, dblValue) Then
                            If Not Double.IsNaN(dblValue) Then
                                Summe(iCols) += dblValue
                                AnzahlWerte(iCols) += 1.0
                            End If
                        End If
                    Next iCols
                End If
            Next iZeile

            '   Insert new row if the summary has not yet been created.
            blnVorherGesamtsummeVorhanden = True
            ' True means a new row is appended; it stays True unless the last row is already
            ' tagged SpreadToolsGS, in which case that row is reused and overwritten.
            If SheetView.RowHeader.Rows(SheetView.Rows.Count - 1).Tag IsNot Nothing Then blnVorherGesamtsummeVorhanden = (SheetView.RowHeader.Rows(SheetView.Rows.Count - 1).Tag.ToString <> "SpreadToolsGS")
            If blnVorherGesamtsummeVorhanden Then
                SheetView.Rows.Count += 1
                SheetView.RowHeader.Rows(SheetView.Rows.Count - 1).Tag = "SpreadToolsGS"
            End If

            '   Set the row type.
            With SheetView.Rows(SheetView.Rows.Count - 1)
                ' Column 0 means no row-type column; otherwise the text is written through the
                ' String overload, so empty text leaves the cell empty.
                If ZeilentypCol <> 0 Then SetValue(SheetView.Cells(SheetView.Rows.Count - 1, ZeilentypCol), ZeilenTypString)
                ' Color.Empty compares equal to Nothing, so passing Color.Empty keeps the row's
                ' current colors.
                If ForeColor <> Nothing Then .ForeColor = ForeColor
                If BackColor <> Nothing Then .BackColor = BackColor
                If Font IsNot Nothing Then .Font = Font
                If Border IsNot Nothing Then .Border = Border
            End With

            With SheetView
                '   Insert summary for each column.
                For iCols = 0 To Cols.Length - 1
                    Select Case Art(iCols)
                        Case ESummenArt.Summe
                        Case ESummenArt.Durchschnitt
                            ' With no numeric values the Double division 0 / 0 gives NaN, which is
                            ' then written into the cell.
                            Summe(iCols) /= AnzahlWerte(iCols)
                    End Select
                    .Cells(.Rows.Count - 1, Cols(iCols)).Value = Summe(iCols)
                Next
            End With

            If SheetView.RowFilter IsNot Nothing Then
                ' Walks the filtered-out list from its end so that RemoveAt does not shift entries
                ' still to be visited.
                For iReihe = SheetView.RowFilter.GetFilteredOutRowList.Count - 1 To 0 Step -1
                    Dim blnEntfernen As Boolean

                    blnEntfernen = True
                    iZeile = CInt(SheetView.RowFilter.GetFilteredOutRowList.Item(iReihe))
                    If SheetView.RowHeader.Rows(iZeile).Tag IsNot Nothing Then
                        ' Only the grand-total row leaves the filtered-out list; subtotal rows and
                        ' plain rows keep their filtered-out state.
                        If SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsGS" Then
                            blnEntfernen = False
                        ElseIf SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsZS" Then
                            blnEntfernen = True
                        End If
                    End If
                    If Not blnEntfernen Then
                        SheetView.RowFilter.GetFilteredOutRowList.RemoveAt(iReihe)
                    End If
                Next
            End If

            ' Reached only when nothing above threw, so a caught exception leaves the result
            ' False.
            Add_Gesamtsumme = True
        Catch ex As Exception
            ' Exceptions are shown as a warning and not passed on; the layout is still resumed
            ' below.
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Runs after the Try block, so a caught exception does not leave the layout suspended.
        If Not blnIsLayoutSuspended Then FpSpread.ResumeLayout()
    End Function

    ''' <summary>
    ''' Tells whether a row is to be skipped as filtered: without a row filter nothing is filtered,
    ''' and with OnlyVisible False nothing is filtered either.
    ''' </summary>
    Public Shared Function IsFiltered(SheetView As SheetView, Row As Integer, OnlyVisible As Boolean) As Boolean
        If SheetView.RowFilter Is Nothing Then
            Return False
        Else
            ' Indexes outside the sheet count as filtered, so callers skip them rather than read
            ' them.
            If Row < 0 Or Row >= SheetView.RowCount Then
                Return True
            Else
                ' A row is filtered only when the filter hides it and the caller asked for visible
                ' rows only.
                Return SheetView.RowFilter.IsRowFilteredOut(Row) And OnlyVisible
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the key that identifies a group for a set of grouping columns from the cell texts of
    ''' the row.
    ''' </summary>
    Private Shared Function GetGroupingKey(SheetView As SheetView, GroupingColumns As List(Of Integer), Row As Integer) As String

        'Each column used for the grouping will be read and appended as string to key

        GetGroupingKey = String.Empty
        For Each iCol As Integer In GroupingColumns
            Dim CellText As String = String.Empty

            ' Reads through the String overload, so an empty or DBNull cell adds empty text.
            GetValue(SheetView.Cells(Row, iCol), CellText)
            ' The comma goes in only once the key is not empty: texts "A" and "X" give "A,X".
            If GetGroupingKey <> String.Empty Then GetGroupingKey &= ","
            GetGroupingKey &= CellText
        Next
    End Function

    Public Shared Function AddSummen(FpSpread As FpSpread, SheetView As SheetView, Cols() As Integer, Art() As ESummenArt,
                        OnlyVisible As Boolean, BackColor As Color, ForeColor As Color, Font As Font, Border As ComplexBorder,
                        ZeilentypCol As Integer, ZeilenTypString As String, Zwischensummen As SortedList(Of Integer, Zwischensumme),
                        Optional ColException As Integer = -1, Optional Kennzeichen As String() = Nothing) As Boolean

        '   Returns True if the summary line was successfully created.
        Dim Zwischensumme = New List(Of Double())
        Dim Summe() As Double
        Dim AnzahlWerte() As Double
        Dim iZeile As Integer
        Dim iCols As Integer

        ' Rebuilds all totals: removes old summary rows, sorts by the subtotal columns, inserts
        ' subtotal rows from the innermost level outwards, and then appends a grand-total row.
        ' Returns False for bad arguments or an empty sheet, and also when an exception is caught.
        AddSummen = False
        If Cols Is Nothing OrElse Cols.Length = 0 OrElse Art Is Nothing OrElse Art.Length <> Cols.Length OrElse
            SheetView Is Nothing OrElse SheetView.RowCount = 0 Then Exit Function

        ' FpSpread is used here before any check, so it must not be Nothing.
        Dim blnIsLayoutSuspended = FpSpread.IsLayoutSuspended

        If Not blnIsLayoutSuspended Then FpSpread.SuspendLayout()

        ReDim Summe(Cols.Length - 1)
        ReDim AnzahlWerte(Cols.Length - 1)
        For Index = 0 To Summe.Length - 1
            Summe(Index) = 0
            AnzahlWerte(Index) = 0
        Next

        Try
            '   Remove existing summary lines
            For iZeile = SheetView.RowCount - 1 To 0 Step -1
                ' Runs from the last row up so that removing a tagged row does not shift rows
                ' still to be checked.
                If SheetView.RowHeader.Rows(iZeile).Tag IsNot Nothing Then
                    If SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsGS" Then
                        SheetView.Rows.Remove(iZeile, 1)
                    ElseIf SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsZS" Then
                        SheetView.Rows.Remove(iZeile, 1)
                    End If
                End If
            Next

            ' Holds one list per subtotal level; each list has the grouping keys of that level in
            ' the order their blocks appear in the sorted sheet.
            Dim GroupingValues = New List(Of List(Of String))     '   List of Groupingvalues for every level
            Dim Columns() As SortInfo

            '  Summary lines will be inserted during the following loop. It would be easier, to sort the Spread in that 
            '  a row increase in index can be assumed to imply a lower level summary line or the next block.
            If Zwischensummen.Values.Count > 0 Then
                ' SortedList keeps its values ordered by key, and IndexOfValue gives each value's
                ' position, so the sort columns follow the key order of Zwischensummen.
                ReDim Columns(Zwischensummen.Values.Count - 1)
                For Each IteratorZwischensumme In Zwischensummen.Values
                    Columns(Zwischensummen.IndexOfValue(IteratorZwischensumme)) = New SortInfo(IteratorZwischensumme.Column, True)
                Next

                ' Sorts all rows ascending by the subtotal columns in level order, so the rows of
                ' each group lie in one block.
                SheetView.SortRows(0, SheetView.RowCount, Columns)

                ' Grows by one column per level, so level n is keyed by the columns of levels 0 to
                ' n together.
                Dim Groupingcolumns = New List(Of Integer)
                For Each IteratorZwischensumme In Zwischensummen.Values
                    Groupingcolumns.Add(IteratorZwischensumme.Column)
                    Dim ColumnGroupingValues = New List(Of String)       '   List of Groupingvalues for that level in a specific order
                    Dim strLastOldKey As String = String.Empty
                    Dim blnFirstRow As Boolean = True

                    For iZeile = 0 To SheetView.RowCount - 1
                        ' Filtered rows are left out here and in the insertion loop below, so the
                        ' group lists and the walk see the same rows.
                        If Not IsFiltered(SheetView, iZeile, OnlyVisible) Then
                            Dim strNewKey = GetGroupingKey(SheetView, Groupingcolumns, iZeile)

                            'vergleiche in der Spalte aktuellen Wert mit d.letzten Eintrag in der Summenwertliste
                            If strNewKey <> strLastOldKey Or blnFirstRow Then
                                ' Records a key only when it differs from the previous row's:
                                ' sorted keys a, a, b, b, c give the list a, b, c.
                                ColumnGroupingValues.Add(strNewKey)
                                strLastOldKey = strNewKey
                                blnFirstRow = False
                            End If
                        End If
                    Next

                    GroupingValues.Add(ColumnGroupingValues)
                Next
            End If

            ' Insert the subtotal rows, level by level

            For iConsiderLevel As Integer = Zwischensummen.Values.Count - 1 To 0 Step -1
                ' Levels are handled from the innermost outwards, so inner subtotal rows are
                ' already in place when an outer level is walked.
                Dim groupingColumnsThisLevel = New List(Of Integer)
                For index2 As Integer = 0 To iConsiderLevel
                    ' Values(index2) goes by position while Zwischensummen(iConsiderLevel) below
                    ' goes by key, so both agree only when the keys are 0 to Count - 1.
                    groupingColumnsThisLevel.Add(Zwischensummen.Values(index2).Column)
                Next

                ' iGroup points at the expected key in GroupingValues for this level;
                ' LastSubTotalRow is the first row of the current group.
                Dim iGroup As Integer = 0
                Dim LastSubTotalRow As Integer = 0
                Dim iInsertRow As Integer
                ' The end is read anew on each pass, so the rows that an inserted subtotal row
                ' pushes down are reached too. The subtotal rows of inner levels open no group.
                iZeile = 0
                Do While iZeile < SheetView.RowCount
                    ' Subtotal rows of inner levels are passed over, so they open no group but
                    ' still lie inside the range that the outer formula covers.
                    If Not IsFiltered(SheetView, iZeile, OnlyVisible) AndAlso Not "SpreadToolsZS".Equals(SheetView.RowHeader.Rows(iZeile).Tag) Then
                        Dim strGroupingValue As String

                        ' Trace for one level with sorted rows a, a, b: rows 0 and 1 match key a;
                        ' row 2 has b, so a subtotal row is inserted at 2 over rows 0 to 1, the b
                        ' row moves to 3, LastSubTotalRow becomes 3 and iGroup moves to b.
                        strGroupingValue = GetGroupingKey(SheetView, groupingColumnsThisLevel, iZeile)

                        'The current row has a different value in the column in this considered level
                        'than the last subtotal value list in the list so subtotal is needed

                        If strGroupingValue <> GroupingValues(iConsiderLevel).Item(iGroup) Then
                            'new group starts
                            iInsertRow = iZeile - 1

                            'Add subtotal row
                            InsertZwischensumme(FpSpread, SheetView, iZeile, ZeilentypCol, Zwischensummen(iConsiderLevel), Cols, Art, LastSubTotalRow, iInsertRow)

                            ' New Gruppe. zählen
                            LastSubTotalRow = iZeile + 1
                            ' Moving iGroup makes the row that started the new group match its key
                            ' when it is visited again after the insertion.
                            iGroup += 1
                        End If
                    End If
                    ' After an insertion this lands on the row that was pushed down, which is then
                    ' checked again and now matches.
                    iZeile += 1
                Loop

                ' The last group has no following row to trigger it, so its subtotal row is
                ' appended after the end, covering LastSubTotalRow to the former last row.
                iZeile = SheetView.RowCount
                InsertZwischensumme(FpSpread, SheetView, iZeile, ZeilentypCol, Zwischensummen(iConsiderLevel), Cols, Art, LastSubTotalRow, iZeile - 1)
            Next

            '   Determine sums and averages.
            For iZeile = 0 To SheetView.RowCount - 1
                Dim blnOK As Boolean

                'check for filter
                If SheetView.RowFilter Is Nothing Then
                    ' The grand total counts rows as Add_Gesamtsumme does, now over the sheet
                    ' including the new subtotal rows.
                    blnOK = True
                Else
                    blnOK = Not SheetView.RowFilter.IsRowFilteredOut(iZeile) Or Not OnlyVisible
                End If
                ' Unlike Add_Gesamtsumme, the tag check runs even for rows the filter excluded, so
                ' a subtotal row matching the exception sets blnOK back to True whatever the
                ' filter said.
                If SheetView.RowHeader.Rows(iZeile).Tag IsNot Nothing Then
                    If SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsGS" Then
                        blnOK = False
                    ElseIf SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsZS" Then
                        blnOK = False

                        '   PROBLEM:        Don't add anything to the sum if this is a summary row.
                        '   GELÖST:         Nicht aufsummieren, wenn es schon eine Zwischensumme ist!

                        '   NOTE:           don't consider DEFINED GROUPS
                        Dim FlagOK As Boolean = True
                        ' Same condition as in Add_Gesamtsumme: a ColException other than -1 and a
                        ' Kennzeichen array that is not Nothing and not empty.
                        If FlagOK <> (ColException = -1) AndAlso
                            FlagOK <> (Kennzeichen Is Nothing) AndAlso
                            FlagOK <> (Kennzeichen.Length = 0) Then
                            Dim strAusnahme As String = String.Empty
                            Try
                                strAusnahme = SheetView.Cells(iZeile, ColException).Value.ToString
                            Catch ex As Exception
                                'Nothing
                            End Try
                            For iKeys = Kennzeichen.GetLowerBound(0) To Kennzeichen.GetUpperBound(0)
                                If Kennzeichen(iKeys) = strAusnahme Then
                                    blnOK = True
                                    Exit For
                                End If
                            Next iKeys
                        End If
                    End If
                End If

                If blnOK Then
                    For iCols = 0 To Cols.Length - 1
                        Dim Value = SheetView.Cells(iZeile, Cols(iCols)).Value
                        Dim dblValue As Double

                        ' Subtotal rows hold formulas, so they count with whatever value the cell
                        ' reports when its text parses as a Double.
                        If Value IsNot Nothing AndAlso Double.TryParse(Value.ToString, dblValue) Then
                            If Not Double.IsNaN(dblValue) Then
                                Summe(iCols) += dblValue
                                AnzahlWerte(iCols) += 1.0
                            End If
                        End If
                    Next iCols
                End If
            Next iZeile

            'Complete total...
            Dim blnVorherGesamtsummeVorhanden As Boolean

            '   Insert new row if the summary has not yet been created.
            blnVorherGesamtsummeVorhanden = True
            ' True leads to a new row; the last row is reused only when it already carries the
            ' SpreadToolsGS tag.
            If SheetView.RowHeader.Rows(SheetView.Rows.Count - 1).Tag IsNot Nothing Then blnVorherGesamtsummeVorhanden = (SheetView.RowHeader.Rows(SheetView.Rows.Count - 1).Tag.ToString <> "SpreadToolsGS")
            If blnVorherGesamtsummeVorhanden Then
                SheetView.Rows.Count += 1
                SheetView.RowHeader.Rows(SheetView.Rows.Count - 1).Tag = "SpreadToolsGS"
            End If

            '   Set the format of the row.
            With SheetView.Rows(SheetView.Rows.Count - 1)
                ' Column 0 means no row-type column, as in Add_Gesamtsumme.
                If ZeilentypCol <> 0 Then SetValue(SheetView.Cells(SheetView.Rows.Count - 1, ZeilentypCol), ZeilenTypString)
                If ForeColor <> Nothing Then .ForeColor = ForeColor
                If BackColor <> Nothing Then .BackColor = BackColor
                If Font IsNot Nothing Then .Font = Font
                If Border IsNot Nothing Then .Border = Border
            End With

            '   Insert summary for each column.
            With SheetView
                For iCols = 0 To Cols.Length - 1
                    Select Case Art(iCols)
                        Case ESummenArt.Summe
                        Case ESummenArt.Durchschnitt
                            ' With no numeric values this is 0 / 0, which gives NaN.
                            Summe(iCols) /= AnzahlWerte(iCols)
                    End Select
                    .Cells(.Rows.Count - 1, Cols(iCols)).Value = Summe(iCols)
                Next
            End With

            If SheetView.RowFilter IsNot Nothing Then
                ' Here both the grand-total row and the subtotal rows are taken out of the
                ' filtered-out list; other rows keep their state.
                For iReihe = SheetView.RowFilter.GetFilteredOutRowList.Count - 1 To 0 Step -1
                    Dim blnEntfernen As Boolean

                    blnEntfernen = True
                    iZeile = CInt(SheetView.RowFilter.GetFilteredOutRowList.Item(iReihe))
                    If SheetView.RowHeader.Rows(iZeile).Tag IsNot Nothing Then
                        If SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsGS" Then
                            blnEntfernen = False
                        ElseIf SheetView.RowHeader.Rows(iZeile).Tag.ToString = "SpreadToolsZS" Then
                            blnEntfernen = False
                        End If
                    End If
                    If Not blnEntfernen Then
                        SheetView.RowFilter.GetFilteredOutRowList.RemoveAt(iReihe)
                    End If
                Next
            End If

            ' Set only when every step above ran without an exception.
            AddSummen = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Resumes only a suspension made here; it runs after the Catch, so it also runs when an
        ' error was shown.
        If Not blnIsLayoutSuspended Then FpSpread.ResumeLayout()
    End Function

    'Mit def. Gruppe:
    '   Das Formelfeld sollte ein BooelanCellType sein!
    Public Shared Function Add_Gesamtsumme(Spread As FpSpread, intSheet As Integer, Cols() As Integer, Art() As ESummenArt,
                    blnOnlyVisible As Boolean, BackColor As Color, ForeColor As Color, Font As Font, Border As ComplexBorder,
                    intZeilentypCol As Integer, strZeilenTypString As String,
                    Optional intColException As Integer = -1, Optional strKennzeichen As String() = Nothing) As Boolean

        '   Gibt True zurück, wenn die Summenzeile generiert wurde
        Add_Gesamtsumme = False
        ' Checks the arguments and that the sheet index is below the sheet count, then hands over
        ' to the SheetView overload; otherwise the result stays False.
        If Spread IsNot Nothing AndAlso Cols IsNot Nothing AndAlso Cols.Length <> 0 AndAlso Art IsNot Nothing AndAlso
            Art.Length = Cols.Length AndAlso intSheet < Spread.Sheets.Count Then

            Add_Gesamtsumme = Add_Gesamtsumme(Spread, Spread.Sheets(intSheet), Cols, Art, blnOnlyVisible, BackColor, ForeColor,
                                              Font, Border, intZeilentypCol, strZeilenTypString, intColException, strKennzeichen)

        End If
    End Function

#Region "SetValue: write new content into the spreadcell"
    ''' <summary>
    ''' With suppression on, 0 clears the cell instead of storing a zero; with it off, every value,
    ''' 0 included, is stored.
    ''' </summary>
    Public Shared Sub SetValue(Cell As Cell, intValue As Integer,
        Optional blnSuppressNull As Boolean = True)

        Try
            If Cell Is Nothing Then Exit Sub

            If blnSuppressNull Then
                If intValue <> 0 Then
                    Cell.Value = intValue
                Else
                    Cell.Value = Nothing
                End If
            Else
                Cell.Value = intValue
            End If
        Catch ex As Exception
            ' A failure while writing leaves the cell cleared.
            Cell.Value = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Out-of-range coordinates or a Nothing sheet are ignored silently; the value then goes
    ''' through the Object overload, which picks the typed overload.
    ''' </summary>
    Public Shared Sub SetValue(Sheet As SheetView, intRow As Integer, intCol As Integer, Value As Object,
        Optional blnSuppressNull As Boolean = True)

        If Sheet Is Nothing OrElse (intRow < 0 Or intRow >= Sheet.RowCount) OrElse (intCol < 0 Or intCol >= Sheet.ColumnCount) Then Exit Sub

        SetValue(Sheet.Cells(intRow, intCol), Value, blnSuppressNull)
    End Sub

    ''' <summary>
    ''' With suppression on, Guid.Empty clears the cell; any other Guid is stored as it is.
    ''' </summary>
    Public Shared Sub SetValue(Cell As Cell, guidValue As Guid, Optional blnSuppressNull As Boolean = True)
        Try
            If Cell Is Nothing Then Exit Sub

            If blnSuppressNull Then
                If guidValue <> Guid.Empty Then
                    Cell.Value = guidValue
                Else
                    Cell.Value = Nothing
                End If
            Else
                Cell.Value = guidValue
            End If
        Catch ex As Exception
            Cell.Value = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the exact runtime type of the value to the typed overloads, so the same
    ''' suppression rules apply to boxed values.
    ''' </summary>
    Public Shared Sub SetValue(Cell As Cell, Value As Object, Optional blnSuppressNull As Boolean = True)
        Try
            ' A Nothing value returns here, so the cell keeps its previous content instead of
            ' being cleared.
            If Cell Is Nothing OrElse Value Is Nothing Then
                Exit Sub
            End If
            Select Case True
                Case Value Is Nothing
                    Cell.Value = Nothing
                ' Compares exact types: types not listed, such as Long or Short, match no case and
                ' leave the cell unchanged.
                Case Value.GetType = GetType(Date)
                    SetValue(Cell, CDate(Value), blnSuppressNull)
                Case Value.GetType = GetType(Integer)
                    SetValue(Cell, CInt(Value), blnSuppressNull)
                Case Value.GetType = GetType(Double)
                    SetValue(Cell, CDbl(Value), blnSuppressNull)
                Case Value.GetType = GetType(Decimal)
                    SetValue(Cell, CDec(Value), blnSuppressNull)
                Case Value.GetType = GetType(Single)
                    ' A Single is widened to Double, so 0 clears the cell under suppression just
                    ' as a Double 0 does.
                    SetValue(Cell, CDbl(Value), blnSuppressNull)
                Case Value.GetType = GetType(String)
                    SetValue(Cell, Value.ToString, blnSuppressNull)
                ' DBNull, as it comes from database rows, always clears the cell.
                Case Value.GetType = GetType(DBNull)
                    Cell.Value = Nothing
                ' Booleans bypass suppression, so False is stored and does not empty the cell.
                Case Value.GetType = GetType(Boolean)
                    Cell.Value = CType(Value, System.Boolean)
                Case Value.GetType = GetType(Byte)
                    ' A Byte goes through the Integer overload, so 0 is suppressed like an Integer
                    ' 0.
                    SetValue(Cell, CInt(Value), blnSuppressNull)
                Case Value.GetType = GetType(Guid)
                    SetValue(Cell, CType(Value, System.Guid), blnSuppressNull)
            End Select
        Catch ex As Exception
            Cell.Value = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' With suppression on, Date.MinValue, Date.MaxValue and a date that fails the text round trip
    ''' clear the cell; without it the date is stored as it is.
    ''' </summary>
    Public Shared Sub SetValue(Cell As Cell, dtValue As Date, Optional blnSuppressNull As Boolean = True)
        Try
            If Cell Is Nothing Then
                Exit Sub
            End If

            If blnSuppressNull Then
                Select Case True
                    Case dtValue = Date.MinValue
                        dtValue = Nothing
                    Case dtValue = Date.MaxValue    'sehr unwahrscheinlich ;-)
                        dtValue = Nothing
                    ' Checked only after the two limits; the date is formatted and parsed back
                    ' into dtValue, so the stored value carries only what the general text format
                    ' keeps, whole seconds without fractions.
                    Case Not Date.TryParse(dtValue.ToString, dtValue)
                        dtValue = Nothing
                End Select
            End If
            ' With suppression, Nothing (Date.MinValue) left by the cases above stands for an
            ' empty cell.
            Cell.Value = If(blnSuppressNull AndAlso dtValue = Nothing, Nothing, CObj(dtValue))
        Catch ex As Exception
            Cell.Value = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' VB compares a Nothing string as equal to String.Empty, so under suppression both Nothing and
    ''' "" clear the cell.
    ''' </summary>
    Public Shared Sub SetValue(Cell As Cell, strValue As String, Optional blnSuppressNull As Boolean = True)
        Try
            If Cell Is Nothing Then Exit Sub

            If blnSuppressNull Then
                If strValue <> String.Empty Then
                    Cell.Value = strValue
                Else
                    Cell.Value = Nothing
                End If
            Else
                Cell.Value = strValue
            End If
        Catch ex As Exception
            Cell.Value = Nothing
        End Try
    End Sub
#End Region

#Region "GetValue: read content of the spreadcell"
    ''' <summary>
    ''' Note the order column, then row, unlike Cells(row, column). The function's own result is
    ''' passed ByRef, so it returns the parsed value or the default.
    ''' </summary>
    Public Shared Function ReadValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        blnDefault As Boolean) As Boolean

        GetValue(Sheet, intCol, intRow, ReadValue, blnDefault)
    End Function

    Public Shared Function ReadValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        defaultValue As Guid) As Guid

        GetValue(sheetView, column, row, ReadValue, defaultValue)
    End Function

    ''' <summary>
    ''' Sets the default first, so an invalid sheet or coordinate returns False with value equal to
    ''' the default.
    ''' </summary>
    Public Shared Function GetValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        ByRef value As Guid, Optional defaultValue As Guid = Nothing) As Boolean

        value = defaultValue
        If sheetView Is Nothing OrElse column >= sheetView.ColumnCount Or column < 0 OrElse row >= sheetView.RowCount Or row < 0 Then
            Return False
        Else
            Return GetValue(sheetView.Cells(row, column), value, defaultValue)
        End If
    End Function

    Public Shared Function ReadValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        defaultValue As Guid?) As Guid?

        GetValue(sheetView, column, row, ReadValue, defaultValue)
    End Function

    Public Shared Function GetValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        ByRef value As Guid?, Optional defaultValue As Guid? = Nothing) As Boolean

        value = defaultValue
        If sheetView Is Nothing OrElse column >= sheetView.ColumnCount Or column < 0 OrElse row >= sheetView.RowCount Or row < 0 Then
            Return False
        Else
            Return GetValue(sheetView.Cells(row, column), value, defaultValue)
        End If
    End Function

    Public Shared Function ReadValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        defaultValue As Integer?) As Integer?

        GetValue(sheetView, column, row, ReadValue, defaultValue)
    End Function

    ''' <summary>
    ''' Reads the cell's Tag, not its value, as an Integer: a Tag "42" gives 42, while a Tag "4x", a
    ''' missing Tag or invalid coordinates give the default.
    ''' </summary>
    Public Shared Function ReadTag(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        defaultValue As Integer?) As Integer?

        If sheetView Is Nothing Then
            Return defaultValue
        ElseIf column >= sheetView.ColumnCount Or column < 0 Then
            Return defaultValue
        ElseIf row >= sheetView.RowCount Or row < 0 Then
            Return defaultValue
        Else
            Dim value As Integer? = defaultValue
            Dim cell = sheetView.Cells(row, column)

            If cell?.Tag Is Nothing Then
                Return defaultValue
            Else
                ' Set to 0 first so the ByRef pass into TryParse, which takes a plain Integer,
                ' starts from a value instead of Nothing.
                value = 0
                If Not Integer.TryParse(cell.Tag.ToString, value) Then
                    value = defaultValue
                End If

                Return value
            End If
        End If
    End Function

    ''' <summary>
    ''' Guid counterpart of the Integer ReadTag: a Tag that Guid.TryParse accepts is returned,
    ''' anything else gives the default.
    ''' </summary>
    Public Shared Function ReadTag(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        defaultValue As Guid?) As Guid?

        If sheetView Is Nothing Then
            Return defaultValue
        ElseIf column >= sheetView.ColumnCount Or column < 0 Then
            Return defaultValue
        ElseIf row >= sheetView.RowCount Or row < 0 Then
            Return defaultValue
        Else
            Dim value As Guid? = defaultValue
            Dim cell = sheetView.Cells(row, column)

            If cell?.Tag Is Nothing Then
                Return defaultValue
            Else
                ' Set to a value first for the same reason as in the Integer ReadTag: TryParse
                ' takes a plain Guid ByRef.
                value = Guid.Empty
                If Not Guid.TryParse(cell.Tag.ToString, value) Then
                    value = defaultValue
                End If

                Return value
            End If
        End If
    End Function

    Public Shared Function GetValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        ByRef value As Integer?, Optional defaultValue As Integer? = Nothing) As Boolean

        value = defaultValue
        If sheetView Is Nothing OrElse column >= sheetView.ColumnCount Or column < 0 OrElse row >= sheetView.RowCount Or row < 0 Then
            Return False
        Else
            Return GetValue(sheetView.Cells(row, column), value, defaultValue)
        End If
    End Function

    Public Shared Function GetValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        ByRef blnValue As Boolean, Optional blnDefault As Boolean = False) As Boolean

        blnValue = blnDefault
        If Sheet Is Nothing OrElse intCol >= Sheet.ColumnCount Or intCol < 0 OrElse intRow >= Sheet.RowCount Or intRow < 0 Then
            Return False
        Else
            Return GetValue(Sheet.Cells(intRow, intCol), blnValue, blnDefault)
        End If
    End Function

    Public Shared Function ReadValue(Cell As Cell, blnDefault As Boolean) As Boolean
        GetValue(Cell, ReadValue, blnDefault)
    End Function

    ''' <summary>
    ''' Converts the cell's value with VB's Boolean conversion; True means the conversion succeeded.
    ''' A missing value or a failed conversion keeps the default and returns False.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef blnValue As Boolean, Optional blnDefault As Boolean = False) As Boolean
        blnValue = blnDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            Try
                ' A value that VB cannot convert to Boolean, such as text other than a number or
                ' True/False, throws and lands in the Catch.
                blnValue = CType(Cell.Value, Boolean)
            Catch
                Return False

            End Try
            Return True
        End If
    End Function

    Public Shared Function ReadValue(Cell As Cell, guidDefault As Guid) As Guid
        GetValue(Cell, ReadValue, guidDefault)
    End Function

    ''' <summary>
    ''' Parses the cell's displayed Text, not its Value, and returns whether parsing succeeded,
    ''' unlike the numeric overloads.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef guidValue As Guid, guidDefault As Guid) As Boolean
        guidValue = guidDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            ' A failed parse puts the default back, because TryParse sets its out value to
            ' Guid.Empty on failure.
            GetValue = Guid.TryParse(Cell.Text, guidValue)
            If Not GetValue Then guidValue = guidDefault
        End If
    End Function

    Public Shared Function GetValue(cell As Cell, ByRef value As Guid?, Optional defaultValue As Guid? = Nothing) As Boolean
        ' Reads through the Guid overload, which parses the Text; a failed read keeps the default.
        Dim guidValue As Guid
        GetValue = GetValue(cell, guidValue, Guid.Empty)
        value = If(GetValue, guidValue, defaultValue)
    End Function

    Public Shared Function ReadValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        dblDefault As Double) As Double
        GetValue(Sheet, intCol, intRow, ReadValue, dblDefault)
    End Function

    Public Shared Function GetValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        ByRef dblValue As Double, Optional dblDefault As Double = 0.0) As Boolean

        dblValue = dblDefault
        If Sheet Is Nothing OrElse intCol >= Sheet.ColumnCount Or intCol < 0 OrElse intRow >= Sheet.RowCount Or intRow < 0 Then
            Return False
        Else
            Return GetValue(Sheet.Cells(intRow, intCol), dblValue, dblDefault)
        End If
    End Function

    Public Shared Function ReadValue(Cell As Cell, dblDefault As Double) As Double
        GetValue(Cell, ReadValue, dblDefault)
    End Function

    Public Shared Function ReadValue(Cell As Cell, decDefault As Decimal) As Decimal
        GetValue(Cell, ReadValue, decDefault)
    End Function

    ''' <summary>
    ''' True means only that the cell had a value: text that does not parse as a Double still
    ''' returns True, with the default in dblValue.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef dblValue As Double, Optional dblDefault As Double = 0.0) As Boolean
        dblValue = dblDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            ' Parses with the current culture; for text "abc" with default 1.5, dblValue is 1.5
            ' and the result is True.
            If Not Double.TryParse(Cell.Value.ToString, dblValue) Then
                dblValue = dblDefault
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Same rules as the Double overload: True whenever the cell has a value, with the default when
    ''' the text does not parse as a Decimal.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef decValue As Decimal, Optional decDefault As Decimal = 0D) As Boolean
        decValue = decDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            If Not Decimal.TryParse(Cell.Value.ToString, decValue) Then
                decValue = decDefault
            End If
            Return True
        End If
    End Function

    Public Shared Function ReadValue(Sheet As SheetView, intCol As Integer, intRow As Integer, strDefault As String) As String
        ReadValue = strDefault
        GetValue(Sheet, intCol, intRow, ReadValue, strDefault)
    End Function

    Public Shared Function GetValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        ByRef strValue As String, Optional strDefault As String = "") As Boolean

        strValue = strDefault
        If Sheet Is Nothing OrElse intCol >= Sheet.ColumnCount Or intCol < 0 OrElse intRow >= Sheet.RowCount Or intRow < 0 Then
            Return False
        Else
            Return GetValue(Sheet.Cells(intRow, intCol), strValue, strDefault)
        End If
    End Function

    Public Shared Function ReadValue(Cell As Cell, strDefault As String) As String
        ReadValue = strDefault
        GetValue(Cell, ReadValue, strDefault)
    End Function

    ''' <summary>
    ''' No check for a Nothing cell here; an empty cell or DBNull returns False with strDefault, and
    ''' any other value returns its ToString.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef strValue As String, Optional strDefault As String = "") As Boolean
        strValue = strDefault
        If Cell.Value Is Nothing OrElse (Cell.Value Is System.DBNull.Value) Then
            Return False
        Else
            strValue = Cell.Value.ToString
            Return True
        End If
    End Function

    Public Shared Function ReadValue(Sheet As SheetView, intCol As Integer, intRow As Integer, intDefault As Integer) As Integer
        GetValue(Sheet, intCol, intRow, ReadValue, intDefault)
    End Function

    Public Shared Function GetValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        ByRef intValue As Integer, Optional intDefault As Integer = 0) As Boolean

        intValue = intDefault
        If Sheet Is Nothing OrElse intRow >= Sheet.RowCount Or intRow < 0 OrElse intCol >= Sheet.ColumnCount Or intCol < 0 Then
            Return False
        Else
            Return GetValue(Sheet.Cells(intRow, intCol), intValue, intDefault)
        End If
    End Function

    Public Shared Function ReadValue(Cell As Cell, intDefault As Integer) As Integer
        GetValue(Cell, ReadValue, intDefault)
    End Function

    ''' <summary>
    ''' True whenever the cell has a value; "3.5" does not parse as an Integer, so it yields the
    ''' default yet still returns True.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef intValue As Integer, Optional intDefault As Integer = 0) As Boolean
        intValue = intDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            If Not Integer.TryParse(Cell.Value.ToString, intValue) Then
                intValue = intDefault
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Nullable variant: value is the default for an empty cell and stays the default when the text
    ''' does not parse.
    ''' </summary>
    Public Shared Function GetValue(cell As Cell, ByRef value As Integer?, Optional defaultValue As Integer? = Nothing) As Boolean
        value = defaultValue
        If cell?.Value Is Nothing Then
            Return False
        Else
            ' Set to 0 first so that passing it ByRef to Integer.TryParse does not start from
            ' Nothing.
            value = 0
            If Not Integer.TryParse(cell.Value.ToString, value) Then
                value = defaultValue
            End If
            Return True
        End If
    End Function

    Public Shared Function ReadValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        dtDefault As Date) As Date

        GetValue(Sheet, intCol, intRow, ReadValue, dtDefault)
    End Function

    Public Shared Function ReadValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        defaultValue As Date?) As Date?

        GetValue(sheetView, column, row, ReadValue, defaultValue)
    End Function

    Public Shared Function GetValue(sheetView As FarPoint.Win.Spread.SheetView, column As Integer, row As Integer,
        ByRef value As Date?, Optional defaultValue As Date? = Nothing) As Boolean

        value = defaultValue
        If sheetView Is Nothing OrElse column >= sheetView.ColumnCount Or column < 0 OrElse row >= sheetView.RowCount Or row < 0 Then
            Return False
        Else
            Return GetValue(sheetView.Cells(row, column), value, defaultValue)
        End If
    End Function

    ''' <summary>
    ''' A default of Nothing, which for Date is Date.MinValue, is replaced by today's date, so a
    ''' missing or unreadable cell yields today.
    ''' </summary>
    Public Shared Function GetValue(Sheet As SheetView, intCol As Integer, intRow As Integer,
        ByRef dtValue As Date, Optional dtDefault As Date = Nothing) As Boolean

        ' Passing Date.MinValue explicitly also turns into today, since it equals Nothing for
        ' Date.
        If dtDefault = Nothing Then dtDefault = Date.Now.Date
        dtValue = dtDefault
        If Sheet Is Nothing OrElse intCol >= Sheet.ColumnCount Or intCol < 0 OrElse intRow >= Sheet.RowCount Or intRow < 0 Then
            Return False
        Else
            Return GetValue(Sheet.Cells(intRow, intCol), dtValue, dtDefault)
        End If
    End Function

    Public Shared Function ReadValue(Cell As Cell, dtDefault As Date) As Date
        GetValue(Cell, ReadValue, dtDefault)
    End Function

    ''' <summary>
    ''' Same default rule as the sheet overload: an empty or unparsable cell gives today unless
    ''' another default is passed. True means only that the cell had a value.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef dtValue As Date, Optional dtDefault As Date = Nothing) As Boolean
        If dtDefault = Nothing Then dtDefault = Date.Now.Date
        dtValue = dtDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            If Not Date.TryParse(Cell.Value.ToString, dtValue) Then
                dtValue = dtDefault
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Nullable variant: the default is kept as given, so Nothing stays Nothing rather than
    ''' becoming today.
    ''' </summary>
    Public Shared Function GetValue(Cell As Cell, ByRef dtValue As Date?, Optional dtDefault As Date? = Nothing) As Boolean
        dtValue = dtDefault
        If Cell?.Value Is Nothing Then
            Return False
        Else
            ' Set to a real Date first because TryParse takes a plain Date ByRef.
            dtValue = New Date
            If Not Date.TryParse(Cell.Value.ToString, dtValue) Then
                dtValue = dtDefault
            End If
            Return True
        End If
    End Function

    Public Shared Function ReadValue2(Sheet As SheetView, intCol As Integer, intRow As Integer,
        dtDefault As Date) As Date

        GetValue2(Sheet, intCol, intRow, ReadValue2, dtDefault)
    End Function

    ''' <summary>
    ''' Unlike GetValue, the default is not replaced by today, so an empty cell with no default
    ''' yields Date.MinValue.
    ''' </summary>
    Public Shared Function GetValue2(Sheet As SheetView, intCol As Integer, intRow As Integer,
        ByRef dtValue As Date, Optional dtDefault As Date = Nothing) As Boolean

        dtValue = dtDefault
        If Sheet Is Nothing OrElse intCol >= Sheet.ColumnCount Or intCol < 0 OrElse intRow >= Sheet.RowCount Or intRow < 0 Then
            Return False
        Else
            Return GetValue2(Sheet.Cells(intRow, intCol), dtValue, dtDefault)
        End If
    End Function

    Public Shared Function ReadValue2(Cell As Cell, dtDefault As Date) As Date
        GetValue2(Cell, ReadValue2, dtDefault)
    End Function

    ''' <summary>
    ''' Same as the Cell overload of GetValue for dates, except that the default is used as given.
    ''' </summary>
    Public Shared Function GetValue2(Cell As Cell, ByRef dtValue As Date, Optional dtDefault As Date = Nothing) As Boolean
        dtValue = dtDefault
        If Cell Is Nothing OrElse Cell.Value Is Nothing Then
            Return False
        Else
            If Not Date.TryParse(Cell.Value.ToString, dtValue) Then
                dtValue = dtDefault
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' With suppression on, 0.0 clears the cell; any other value, NaN included, is stored as it is.
    ''' </summary>
    Public Shared Sub SetValue(Cell As Cell, dblValue As Double, Optional blnSuppressNull As Boolean = True)
        Try
            If Cell Is Nothing Then Exit Sub

            If blnSuppressNull Then
                If dblValue <> 0.0 Then
                    Cell.Value = dblValue
                Else
                    Cell.Value = Nothing
                End If
            Else
                Cell.Value = dblValue
            End If
        Catch ex As Exception
            Cell.Value = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Maps a field name to a sheet column index; -1 means the field is not shown.
    ''' </summary>
    Public Delegate Function GetColFromFieldname(Fieldname As String) As Integer
    Public Shared Function AddDataRow(Sheet As SheetView, DataRow As DataRow, GetColFromFieldname As GetColFromFieldname,
        blnSuppressNullValues As Boolean) As Boolean

        Dim iCol As Integer
        Dim iRow As Integer

        ' The new row's index is the current row count, since the row is added at the end.
        iRow = Sheet.RowCount
        ' Deleted rows have no current values to read, so they are refused before a row is added.
        If DataRow.RowState = DataRowState.Deleted Then
            Return False
        Else
            ' The row is added before any value is written; if writing throws, the row stays and
            ' False is returned.
            Sheet.RowCount += 1
            Try
                For Each DataColumn As DataColumn In DataRow.Table.Columns
                    iCol = GetColFromFieldname(DataColumn.ColumnName)
                    If iCol <> -1 Then
                        Dim Value As Object

                        Value = DataRow(DataColumn.ColumnName)
                        ' Goes through the Object overload, so DBNull clears the cell, types not
                        ' handled there are skipped, and suppression applies as in SetValue.
                        SetValue(Sheet.Cells(iRow, iCol), Value, blnSuppressNullValues)
                    End If
                Next
            Catch
                Return False
            End Try
            Return True
        End If
    End Function
    Public Shared Function AddDataRow(Sheet As SheetView, DataRow As DataRow,
        UseColumnTags As Boolean, SuppressNullValues As Boolean) As Boolean

        Dim iRow As Integer
        Dim Column As Column


        iRow = Sheet.RowCount
        If DataRow.RowState = DataRowState.Deleted Then
            Return False
        Else
            Sheet.RowCount += 1
            Try
                For Each DataColumn As DataColumn In DataRow.Table.Columns
                    ' Finds the column whose Tag equals the field name; fields without such a
                    ' column are skipped. UseColumnTags does not change this path.
                    Column = Sheet.GetColumnFromTag(Nothing, DataColumn.ColumnName)
                    If Column IsNot Nothing Then
                        Dim Value As Object

                        Value = DataRow(DataColumn.ColumnName)
                        SetValue(Sheet.Cells(iRow, Column.Index), Value, SuppressNullValues)
                    End If
                Next
            Catch
                Return False
            End Try
            Return True
        End If
    End Function

    '   Standardmargins:    30.    30.        20.     40.     75.     40.
    Public Shared Sub SetMargins(Sheet As SheetView, Optional intLeft As Integer = 30, Optional intRight As Integer = 30,
                                 Optional intTop As Integer = 20, Optional intBottom As Integer = 40,
                                 Optional intHeader As Integer = 75, Optional intFooter As Integer = 40)
        ' Writes all six print margins at once; omitted arguments take the defaults listed above.
        With Sheet.PrintInfo.Margin
            .Left = intLeft
            .Top = intTop
            .Right = intRight
            .Bottom = intBottom
            .Header = intHeader
            .Footer = intFooter
        End With
    End Sub

    Public Shared Sub SetJobnameHeaderFooter(Sheet As SheetView, strJobname As String, strÜberschrift As String,
      Optional strHeader As String = "/fz""18""[ÜBERSCHRIFT]/r%Zeitraum%/n/n/fz""10"" /n/n/fb1%Fa_Name%/fb0/n%Fa_Firma%/n%Fa_Straße%/n%Fa_PLZ-Ort%/n",
      Optional strFooter As String = "/fz""6"" %ProgName_ProgVersion%/c/p von /pc/rwww.LorvaTor.example         .")
        With Sheet.PrintInfo
            .JobName = strJobname
            ' Only the placeholder [ÜBERSCHRIFT] is replaced by the heading; the other tokens of
            ' the header and the whole footer are passed on unchanged.
            .Header = strHeader.Replace("[ÜBERSCHRIFT]", strÜberschrift)
            .Footer = strFooter
        End With
    End Sub

    Public Shared Sub SetFilterStrings(Sheet As SheetView, Optional strBlanks As String = "(Nur nicht leere)",
        Optional strNonBlanks As String = "(Nur leere)", Optional strAll As String = "(Alle)")

        ' Does nothing when the sheet has no row filter.
        If Sheet.RowFilter IsNot Nothing Then
            With Sheet.RowFilter
                ' The parameter names are crossed: strBlanks sets NonBlanksString and strNonBlanks
                ' sets BlanksString, as the default texts show, so pass each text by the property
                ' it is meant for.
                .NonBlanksString = strBlanks
                .AllString = strAll
                .BlanksString = strNonBlanks
            End With
        End If
    End Sub

    Public Shared Sub SetSheetCornerText(Sheet As SheetView, strText As String)
        ' Replaces the corner's cell type with one that paints the fixed text, so the corner shows
        ' it whatever its value is.
        Dim corner = New SheetCornerTextCell(strText)

        Sheet.SheetCornerStyle.CellType = corner
    End Sub

    ''' <summary>
    ''' General cell type that always paints the text it was built with.
    ''' </summary>
    Public Class SheetCornerTextCell
        Inherits GeneralCellType

        Dim mstrText As String

        Public Overrides Sub PaintCell(ByVal g As Graphics,
                                       ByVal r As Rectangle,
                                       ByVal appearance As Appearance,
                                       ByVal value As Object, ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single)
            ' The value passed in is ignored and the stored text is painted with the given
            ' appearance and zoom.
            MyBase.PaintCell(g, r, appearance, mstrText, isSelected, isLocked, zoomFactor)
        End Sub

        Public Sub New(strText As String)
            MyBase.New()
            mstrText = strText
        End Sub
    End Class

    ''' <summary>
    ''' Adds one whole row, all columns wide, to the selection, and makes it active if asked; a
    ''' Nothing sheet or an index outside the rows is ignored.
    ''' </summary>
    Public Shared Sub SelectRow(Sheet As SheetView, RowIndex As Integer, SetActive As Boolean)
        If Sheet IsNot Nothing And RowIndex >= 0 Then
            With Sheet
                If .Rows.Count > RowIndex Then
                    ' AddSelection adds to the sheet's selection; it covers column 0 through the
                    ' column count.
                    .AddSelection(RowIndex, 0, 1, .Columns.Count)
                    If SetActive Then
                        .ActiveRowIndex = RowIndex
                    End If
                End If
            End With
        End If
    End Sub

    Public Shared Sub SelectRow(Sheet As SheetView, Row As Row, SetActive As Boolean)
        ' Row-object variant: checks the row and its index, then uses the index overload.
        If Sheet IsNot Nothing AndAlso Row IsNot Nothing AndAlso Row.Index >= 0 Then SelectRow(Sheet, Row.Index, SetActive)
    End Sub

    ''' <summary>
    ''' Keeps row 0 and the last three rows, then adds rowcount empty rows after row 0. With 10
    ''' rows, rows 1 to 6 are removed and the result has 4 + rowcount rows.
    ''' </summary>
    Public Shared Sub ResetSpread(Sheet As SheetView, rowcount As Integer)
        With Sheet
            ' Count - 4 rows starting at 1 reach up to the fourth-last row, which leaves exactly
            ' the first row and the last three.
            .Rows.Remove(1, .Rows.Count - 4)
            .Rows.Add(1, rowcount)
        End With
    End Sub

    Public Shared Sub ResetSpreadNull(Sheet As SheetView)
        With Sheet
            ' Empties all but the last four rows: with 10 rows, the first 6 are removed and 6 new
            ' empty rows are put back at the top, so the count stays 10.
            Dim iAnzahl = .Rows.Count - 4
            .Rows.Remove(0, iAnzahl)
            .Rows.Add(0, iAnzahl)
        End With
    End Sub

    ''' <summary>
    ''' Removes one whole row from the selection; indexes outside the rows are ignored.
    ''' </summary>
    Public Shared Sub DeSelectRow(Sheet As SheetView, intRow As Integer)
        With Sheet
            If .Rows.Count > intRow And intRow >= 0 Then
                .RemoveSelection(intRow, 0, 1, .Columns.Count)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Describes one subtotal level: Column is the grouping column the sheet is sorted and split
    ''' on, Type is written into the row-type column, and the colors, font and border style the
    ''' inserted row.
    ''' </summary>
    Public Class Zwischensumme
        Public Column As Integer
        Public Header As String
        Public Type As String
        Public BackColor As Color
        Public ForeColor As Color
        Public Font As Font
        Public Border As ComplexBorder

        Public Sub New(intColumn As Integer, strHeader As String, strType As String, BackColor As Color, ForeColor As Color, Font As Font, Border As ComplexBorder)
            Column = intColumn
            Header = strHeader
            Type = strType
            Me.BackColor = BackColor
            Me.ForeColor = ForeColor
            Me.Font = Font
            Me.Border = Border
        End Sub
    End Class

    ''' <summary>
    ''' Inserts one subtotal row at intRow, tags it SpreadToolsZS and gives each listed column a
    ''' relative formula over rows intStartRow to intStoppRow, counted before the insertion, which
    ''' lie just above the new row.
    ''' </summary>
    Public Shared Sub InsertZwischensumme(Spread As FpSpread, Sheet As SheetView, intRow As Integer, intZeilentypCol As Integer, ZS As Zwischensumme, Cols() As Integer, Art() As ESummenArt, intStartRow As Integer, intStoppRow As Integer)

        Dim blnIsLayoutSuspended = Spread.IsLayoutSuspended

        If Not blnIsLayoutSuspended Then Spread.SuspendLayout()
        ' The new row pushes the row at intRow and all below it down by one, so callers must
        ' adjust their indexes.
        Sheet.Rows.Add(intRow, 1)
        ' Written with suppression off, so even an empty Type goes into the cell; intZeilentypCol
        ' is written without the check for 0 that the grand-total row makes.
        SetValue(Sheet.Cells(intRow, intZeilentypCol), ZS.Type, False)
        With Sheet.Rows(intRow)
            .Tag = "SpreadToolsZS"
            .Visible = True
            ' Color.Empty compares equal to Nothing, so an empty color leaves the row's color
            ' unchanged.
            If ZS.ForeColor <> Nothing Then .ForeColor = ZS.ForeColor
            If ZS.BackColor <> Nothing Then .BackColor = ZS.BackColor
            If ZS.Font IsNot Nothing Then .Font = ZS.Font
            If ZS.Border IsNot Nothing Then .Border = ZS.Border
        End With

        For iZeile = 0 To Cols.Length - 1
            With Sheet.Cells(intRow, Cols(iZeile))
                Select Case Art(iZeile)
                    Case ESummenArt.Summe
                        ' References are relative R1C1 offsets from the new row: for intRow 10,
                        ' start 4 and stop 9 the formula is SUM(R[-6]C:R[-1]C), rows 4 to 9 of the
                        ' same column.
                        .Formula = "SUM(R[-" & intRow - intStartRow & "]C:R[-" & intRow - intStoppRow & "]C)"
                    Case ESummenArt.Durchschnitt
                        .Formula = "AVERAGE(R[-" & intRow - intStartRow & "]C:R[-" & intRow - intStoppRow & "]C)"
                End Select
            End With
        Next

        If Not blnIsLayoutSuspended Then Spread.ResumeLayout()
    End Sub

#Region "Spaltensummen"
    ''' <summary>
    ''' Sums the column's text values over rows 1 to Count - 4, which leaves out the first row and
    ''' the last three, the same rows that ResetSpread keeps.
    ''' </summary>
    Public Shared Function MakeColSum(Sheet As SheetView, intCol As Integer) As Double
        Dim dblValue As Double = 0
        Dim dblZwischenspeicher As Double = 0
        ' With 10 rows the loop covers rows 1 to 6.
        For iZeile = 1 To Sheet.Rows.Count - 4
            ' Text that is no number, such as empty text, counts as zero. A number, negative ones
            ' too, is converted to Double with the current culture.
            If IsNumeric(Sheet.Cells(iZeile, intCol).Text) Then
                dblZwischenspeicher = Sheet.Cells(iZeile, intCol).Text
            Else
                dblZwischenspeicher = 0
            End If
            dblValue += dblZwischenspeicher
        Next
        Return dblValue
    End Function

    ''' <summary>
    ''' Sums from row 0 to Count - intBis; with the default 3 the last two rows are left out.
    ''' </summary>
    Public Shared Function MakeColSumNull(Sheet As SheetView, intCol As Integer, Optional intBis As Integer = 3) As Double
        Dim dblValue As Double = 0
        Dim dblZwischenspeicher As Double = 0
        ' With 10 rows and intBis 3 the loop covers rows 0 to 7.
        For iZeile = 0 To Sheet.Rows.Count - intBis
            If IsNumeric(Sheet.Cells(iZeile, intCol).Text) Then
                dblZwischenspeicher = Sheet.Cells(iZeile, intCol).Text
            Else
                dblZwischenspeicher = 0
            End If
            dblValue += dblZwischenspeicher
        Next
        Return dblValue
    End Function

    ''' <summary>
    ''' Sums rows intVon to Count - intBis, so both ends of the range can be chosen; if intVon is
    ''' past the end, the loop does not run and the sum is 0.
    ''' </summary>
    Public Shared Function MakeColSumSpez(Sheet As SheetView, intCol As Integer, Optional intBis As Integer = 3, Optional intVon As Integer = 0) As Double
        Dim dblValue As Double = 0
        Dim dblZwischenspeicher As Double = 0
        ' With 10 rows, intVon 2 and intBis 3 the loop covers rows 2 to 7.
        For iZeile = intVon To Sheet.Rows.Count - intBis
            If IsNumeric(Sheet.Cells(iZeile, intCol).Text) Then
                dblZwischenspeicher = Sheet.Cells(iZeile, intCol).Text
            Else
                dblZwischenspeicher = 0
            End If
            dblValue += dblZwischenspeicher
        Next
        Return dblValue
    End Function
#End Region
End Class
