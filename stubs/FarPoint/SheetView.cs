// Stand-in for the FarPoint Spread grid, which is not served: the sheet model (cells, rows,
// columns, headers, spans, selection, filter, sorting and the SUM/AVERAGE formulas the callers
// write). Own code written from the suite's callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using FarPoint.Win.Spread.Model;

namespace FarPoint.Win.Spread
{
    internal class CellData
    {
        public object Value; public string Formula; public object Tag; public bool? Locked;
        public Font Font; public Color BackColor, ForeColor; public ComplexBorder Border;
        public CellHorizontalAlignment HorizontalAlignment; public CellVerticalAlignment VerticalAlignment;
    }

    internal class LineData
    {
        public readonly Dictionary<LineData, CellData> Cells = new Dictionary<LineData, CellData>();
        public object Tag; public bool Visible = true, Resizable = true; public bool? Locked; public float Size;
        public string Label; public Font Font; public Color BackColor, ForeColor; public ComplexBorder Border;
        public CellHorizontalAlignment HorizontalAlignment; public CellVerticalAlignment VerticalAlignment;
        public LineData(float size) { Size = size; }
        public CellData Cell(LineData key, bool create)
        {
            if (!Cells.TryGetValue(key, out var c) && create) Cells[key] = c = new CellData();
            return c;
        }
    }

    /// <summary>Rows, columns and the cells of one area (the data area or the column header).</summary>
    internal class Area
    {
        public readonly List<LineData> Rows = new List<LineData>();
        public readonly List<LineData> Columns;
        public readonly SheetView Sheet;
        public Area(SheetView sheet, List<LineData> columns) { Sheet = sheet; Columns = columns; }
        public void SetCount(List<LineData> lines, int count, float size)
        {
            if (count < 0) throw new ArgumentOutOfRangeException(nameof(count));
            while (lines.Count > count) lines.RemoveAt(lines.Count - 1);
            while (lines.Count < count) lines.Add(new LineData(size));
        }
    }

    public sealed class Cell
    {
        private readonly Area _area; private readonly LineData _row, _column;
        internal Cell(Area area, LineData row, LineData column) { _area = area; _row = row; _column = column; }
        private CellData Data(bool create) => _row.Cell(_column, create);
        internal SheetView Sheet => _area.Sheet;

        public Row Row => new Row(_area, _row);
        public Column Column => new Column(_area.Sheet, _column);

        /// <summary>A formula cell gives its computed value.</summary>
        public object Value
        {
            get { var d = Data(false); return d == null ? null : d.Formula != null ? Formulas.Evaluate(this, d.Formula) : d.Value; }
            set { var d = Data(true); d.Value = value is DBNull ? null : value; d.Formula = null; _area.Sheet.Changed(); }
        }
        public string Text
        {
            get => CellType.GeneralCellType.FormatValue(Value);
            set => Value = value;
        }
        /// <summary>SUM and AVERAGE over a range in R1C1 or A1 notation.</summary>
        public string Formula
        {
            get => Data(false)?.Formula;
            set { var d = Data(true); d.Formula = string.IsNullOrEmpty(value) ? null : value.TrimStart('='); d.Value = null; _area.Sheet.Changed(); }
        }
        public object Tag { get => Data(false)?.Tag; set => Data(true).Tag = value; }
        /// <summary>The cell's own lock, else its row's, else its column's.</summary>
        public bool Locked { get => Data(false)?.Locked ?? _row.Locked ?? _column.Locked ?? false; set => Data(true).Locked = value; }
        public Font Font { get => Data(false)?.Font; set { Data(true).Font = value; _area.Sheet.Changed(); } }
        public Color BackColor { get => Data(false)?.BackColor ?? Color.Empty; set { Data(true).BackColor = value; _area.Sheet.Changed(); } }
        public Color ForeColor { get => Data(false)?.ForeColor ?? Color.Empty; set { Data(true).ForeColor = value; _area.Sheet.Changed(); } }
        public ComplexBorder Border { get => Data(false)?.Border; set { Data(true).Border = value; _area.Sheet.Changed(); } }
        public CellHorizontalAlignment HorizontalAlignment { get => Data(false)?.HorizontalAlignment ?? 0; set => Data(true).HorizontalAlignment = value; }
        public CellVerticalAlignment VerticalAlignment { get => Data(false)?.VerticalAlignment ?? 0; set => Data(true).VerticalAlignment = value; }
    }

    public sealed class Row
    {
        private readonly Area _area; internal readonly LineData Data;
        internal Row(Area area, LineData data) { _area = area; Data = data; }
        public int Index => _area.Rows.IndexOf(Data);
        public object Tag { get => Data.Tag; set => Data.Tag = value; }
        public bool Visible { get => Data.Visible; set { Data.Visible = value; _area.Sheet.Changed(); } }
        public float Height { get => Data.Size; set { Data.Size = value; _area.Sheet.Changed(); } }
        public bool Locked { get => Data.Locked ?? false; set => Data.Locked = value; }
        public Font Font { get => Data.Font; set { Data.Font = value; _area.Sheet.Changed(); } }
        public Color BackColor { get => Data.BackColor; set { Data.BackColor = value; _area.Sheet.Changed(); } }
        public Color ForeColor { get => Data.ForeColor; set { Data.ForeColor = value; _area.Sheet.Changed(); } }
        public ComplexBorder Border { get => Data.Border; set { Data.Border = value; _area.Sheet.Changed(); } }
        public CellHorizontalAlignment HorizontalAlignment { get => Data.HorizontalAlignment; set => Data.HorizontalAlignment = value; }
        public CellVerticalAlignment VerticalAlignment { get => Data.VerticalAlignment; set => Data.VerticalAlignment = value; }
    }

    public sealed class Column
    {
        private readonly SheetView _sheet; internal readonly LineData Data;
        internal Column(SheetView sheet, LineData data) { _sheet = sheet; Data = data; }
        public int Index => _sheet.Data.Columns.IndexOf(Data);
        public object Tag { get => Data.Tag; set => Data.Tag = value; }
        public string Label { get => Data.Label; set { Data.Label = value; _sheet.Changed(); } }
        public bool Visible { get => Data.Visible; set { Data.Visible = value; _sheet.Changed(); } }
        public float Width { get => Data.Size; set { Data.Size = Math.Max(0, value); _sheet.Changed(); } }
        public bool Locked { get => Data.Locked ?? false; set => Data.Locked = value; }
        public bool Resizable { get => Data.Resizable; set => Data.Resizable = value; }
        public Font Font { get => Data.Font; set { Data.Font = value; _sheet.Changed(); } }
        public Color BackColor { get => Data.BackColor; set { Data.BackColor = value; _sheet.Changed(); } }
        public Color ForeColor { get => Data.ForeColor; set { Data.ForeColor = value; _sheet.Changed(); } }
        public ComplexBorder Border { get => Data.Border; set { Data.Border = value; _sheet.Changed(); } }
        public CellHorizontalAlignment HorizontalAlignment { get => Data.HorizontalAlignment; set => Data.HorizontalAlignment = value; }
        public CellVerticalAlignment VerticalAlignment { get => Data.VerticalAlignment; set => Data.VerticalAlignment = value; }
    }

    public sealed class Cells
    {
        private readonly Area _area;
        internal Cells(Area area) { _area = area; }
        public Cell this[int row, int column] => Get(row, column);
        public Cell Get(int row, int column) => new Cell(_area, _area.Rows[row], _area.Columns[column]);
    }

    public sealed class Rows : IEnumerable
    {
        private readonly Area _area;
        internal Rows(Area area) { _area = area; }
        public Row this[int index] => Get(index);
        public Row Get(int index) => new Row(_area, _area.Rows[index]);
        public int Count { get => _area.Rows.Count; set { _area.Sheet.RemovingRows(value, _area.Rows.Count - value); _area.SetCount(_area.Rows, value, SheetView.DefaultRowHeight); _area.Sheet.Changed(); } }
        public void Add(int row, int count)
        {
            for (int i = 0; i < count; i++) _area.Rows.Insert(row, new LineData(SheetView.DefaultRowHeight));
            _area.Sheet.RowsInserted(row, count);
        }
        public void Remove(int row, int count)
        {
            _area.Sheet.RemovingRows(row, count);
            _area.Rows.RemoveRange(row, count);
            _area.Sheet.Changed();
        }
        public IEnumerator GetEnumerator() { for (int i = 0; i < _area.Rows.Count; i++) yield return Get(i); }
    }

    public sealed class Columns : IEnumerable
    {
        private readonly SheetView _sheet;
        internal Columns(SheetView sheet) { _sheet = sheet; }
        public Column this[int index] => Get(index);
        public Column Get(int index) => new Column(_sheet, _sheet.Data.Columns[index]);
        public int Count { get => _sheet.Data.Columns.Count; set => _sheet.ColumnCount = value; }
        public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Get(i); }
    }

    public sealed class ColumnHeader
    {
        internal readonly Area Area;
        internal ColumnHeader(SheetView sheet) { Area = new Area(sheet, sheet.Data.Columns); Area.Rows.Add(new LineData(SheetView.DefaultRowHeight)); }
        public Cells Cells => new Cells(Area);
        public bool Visible { get; set; } = true;
        /// <summary>The text a column header shows: its cell of the last header row, else its label, else its letter.</summary>
        internal string Caption(int column)
        {
            var text = new Cells(Area).Get(Area.Rows.Count - 1, column).Text;
            if (text.Length == 0) text = Area.Sheet.Columns[column].Label;
            return string.IsNullOrEmpty(text) ? SheetView.Letters(column + 1) : text;
        }
    }

    public sealed class HeaderColumns { public Column Default { get; internal set; } }

    /// <summary>The row header's rows are the sheet's rows, so a tag set on one is seen on the other.</summary>
    public sealed class RowHeader
    {
        private readonly SheetView _sheet;
        internal RowHeader(SheetView sheet) { _sheet = sheet; Columns = new HeaderColumns { Default = new Column(sheet, new LineData(40)) }; }
        public Rows Rows => _sheet.Rows;
        public HeaderColumns Columns { get; }
        public bool Visible { get; set; } = true;
    }

    public class CellRange
    {
        public CellRange(int row, int column, int rowCount, int columnCount) { Row = row; Column = column; RowCount = rowCount; ColumnCount = columnCount; }
        public int Row { get; }
        public int Column { get; }
        public int RowCount { get; }
        public int ColumnCount { get; }
        internal bool Contains(int row, int column) => row >= Row && row < Row + RowCount && column >= Column && column < Column + ColumnCount;
    }

    public class SortInfo
    {
        public SortInfo(int index, bool ascending) { Index = index; Ascending = ascending; }
        public int Index { get; }
        public bool Ascending { get; }
    }

    /// <summary>
    /// Hides the rows whose cell in a column does not match a criterion. The list of rows filtered
    /// out is kept as indexes and follows rows inserted or removed.
    /// </summary>
    public class HideRowFilter
    {
        private readonly SheetView _sheet;
        private readonly ArrayList _filteredOut = new ArrayList();
        public HideRowFilter(SheetView sheet) { _sheet = sheet; }
        public string AllString { get; set; } = "(All)";
        public string BlanksString { get; set; } = "(Blanks)";
        public string NonBlanksString { get; set; } = "(NonBlanks)";

        public bool IsRowFilteredOut(int row) => _filteredOut.Contains(row);
        public ArrayList GetFilteredOutRowList() => _filteredOut;

        /// <summary>Filters on one column: AllString shows every row, BlanksString the empty cells, NonBlanksString the filled ones, other text equal cells.</summary>
        public void Filter(int column, string criterion)
        {
            _filteredOut.Clear();
            if (criterion != AllString)
                for (int r = 0; r < _sheet.RowCount; r++)
                {
                    var text = _sheet.Cells[r, column].Text;
                    bool keep = criterion == BlanksString ? text.Length == 0 : criterion == NonBlanksString ? text.Length > 0 : text == criterion;
                    if (!keep) _filteredOut.Add(r);
                }
            _sheet.Changed();
        }

        internal void Shift(int from, int by)
        {
            for (int i = _filteredOut.Count - 1; i >= 0; i--)
            {
                int r = (int)_filteredOut[i];
                if (by < 0 && r >= from && r < from - by) _filteredOut.RemoveAt(i);
                else if (r >= from) _filteredOut[i] = r + by;
            }
        }
    }

    public class SheetView : ISupportInitialize
    {
        internal const float DefaultRowHeight = 20, DefaultColumnWidth = 60;
        internal readonly Area Data;
        private readonly List<CellRange> _spans = new List<CellRange>();
        internal readonly List<CellRange> Selections = new List<CellRange>();
        private int _activeRow, _activeColumn;

        public SheetView()
        {
            Data = new Area(this, new List<LineData>());
            Reset();
        }

        /// <summary>Back to an empty sheet of 500 rows and 26 columns.</summary>
        public void Reset()
        {
            Data.Rows.Clear(); Data.Columns.Clear(); _spans.Clear(); Selections.Clear();
            ColumnHeader = new ColumnHeader(this); RowHeader = new RowHeader(this);
            DefaultStyle = new StyleInfo { BackColor = SystemColors.Window, ForeColor = SystemColors.WindowText };
            SheetCornerStyle = new StyleInfo { BackColor = SystemColors.Control, ForeColor = SystemColors.ControlText };
            PrintInfo = new PrintInfo(); RowFilter = null; _activeRow = _activeColumn = 0;
            RowCount = 500; ColumnCount = 26;
        }

        public FpSpread FpSpread { get; internal set; }
        public string SheetName { get; set; } = "Sheet1";
        public ReferenceStyle ReferenceStyle { get; set; }
        public OperationMode OperationMode { get; set; }
        public SelectionPolicy SelectionPolicy { get; set; }
        public SelectionUnit SelectionUnit { get; set; }
        public Color GrayAreaBackColor { get; set; } = SystemColors.ControlDark;
        public int FrozenColumnCount { get; set; }
        public StyleInfo DefaultStyle { get; private set; }
        public StyleInfo SheetCornerStyle { get; private set; }
        public PrintInfo PrintInfo { get; set; }
        public HideRowFilter RowFilter { get; set; }
        public ColumnHeader ColumnHeader { get; private set; }
        public RowHeader RowHeader { get; private set; }

        public Cells Cells => new Cells(Data);
        public Rows Rows => new Rows(Data);
        public Columns Columns => new Columns(this);

        public int RowCount { get => Rows.Count; set => Rows.Count = value; }
        public int ColumnCount
        {
            get => Data.Columns.Count;
            set { Data.SetCount(Data.Columns, value, DefaultColumnWidth); Changed(); }
        }

        public bool GetRowVisible(int row) => Data.Rows[row].Visible && (RowFilter == null || !RowFilter.IsRowFilteredOut(row));
        public bool GetColumnVisible(int column) => Data.Columns[column].Visible;

        public Column GetColumnFromTag(Column start, string tag)
        {
            int from = start == null ? 0 : start.Index + 1;
            for (int c = from; c < ColumnCount; c++) if (Equals(Data.Columns[c].Tag, tag)) return Columns[c];
            return null;
        }

        public void AddSpanCell(int row, int column, int rowCount, int columnCount) { _spans.Add(new CellRange(row, column, rowCount, columnCount)); Changed(); }
        /// <summary>The span that holds the cell, or the cell alone where none does.</summary>
        public CellRange GetSpanCell(int row, int column) => _spans.FirstOrDefault(s => s.Contains(row, column)) ?? new CellRange(row, column, 1, 1);

        public int ActiveRowIndex { get => _activeRow; set { _activeRow = value; Changed(); } }
        public int ActiveColumnIndex { get => _activeColumn; set { _activeColumn = value; Changed(); } }
        public Cell ActiveCell => RowCount == 0 || ColumnCount == 0 ? null : Cells[_activeRow, _activeColumn];
        public void SetActiveCell(int row, int column) { _activeRow = row; _activeColumn = column; Changed(); }

        public void AddSelection(int row, int column, int rowCount, int columnCount) { Selections.Add(new CellRange(row, column, rowCount, columnCount)); Changed(); }
        public void ClearSelection() { Selections.Clear(); Changed(); }
        /// <summary>Takes the rows of the range out of every selection that covers them.</summary>
        public void RemoveSelection(int row, int column, int rowCount, int columnCount)
        {
            var kept = new List<CellRange>();
            foreach (var s in Selections)
            {
                bool overlaps = s.Row < row + rowCount && row < s.Row + s.RowCount && s.Column < column + columnCount && column < s.Column + s.ColumnCount;
                if (!overlaps) { kept.Add(s); continue; }
                if (s.Row < row) kept.Add(new CellRange(s.Row, s.Column, row - s.Row, s.ColumnCount));
                int end = s.Row + s.RowCount, cut = row + rowCount;
                if (end > cut) kept.Add(new CellRange(cut, s.Column, end - cut, s.ColumnCount));
            }
            Selections.Clear(); Selections.AddRange(kept); Changed();
        }
        internal bool IsSelected(int row, int column) => Selections.Any(s => s.Contains(row, column));

        /// <summary>Sorts the rows by the keys in order; empty cells come first, numbers compare as numbers.</summary>
        public bool SortRows(int row, int count, SortInfo[] keys)
        {
            var block = Data.Rows.GetRange(row, count);
            var sorted = block.Select((line, i) => new { line, i }).ToList();
            sorted.Sort((a, b) =>
            {
                foreach (var k in keys)
                {
                    int c = CompareValues(ValueOf(a.line, k.Index), ValueOf(b.line, k.Index));
                    if (c != 0) return k.Ascending ? c : -c;
                }
                return a.i.CompareTo(b.i);
            });
            for (int i = 0; i < count; i++) Data.Rows[row + i] = sorted[i].line;
            Changed();
            return true;
        }

        private object ValueOf(LineData line, int column) => new Cell(Data, line, Data.Columns[column]).Value;

        internal static int CompareValues(object a, object b)
        {
            if (a == null || b == null) return a == null ? (b == null ? 0 : -1) : 1;
            if (CellType.GeneralCellType.IsNumber(a) && CellType.GeneralCellType.IsNumber(b)) return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b));
            if (a is DateTime da && b is DateTime db) return da.CompareTo(db);
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCulture);
        }

        internal static string Letters(int column)
        {
            var s = string.Empty;
            for (; column > 0; column = (column - 1) / 26) s = (char)('A' + (column - 1) % 26) + s;
            return s;
        }

        internal void RowsInserted(int row, int count) { RowFilter?.Shift(row, count); Changed(); }
        internal void RemovingRows(int row, int count) { if (count > 0) RowFilter?.Shift(row, -count); }
        internal void Changed() => FpSpread?.Invalidate();

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>The formulas the callers write: SUM and AVERAGE of one range, R1C1 (relative or absolute) or A1.</summary>
    internal static class Formulas
    {
        private static readonly Regex Call = new Regex(@"^\s*(SUM|AVERAGE)\((.+?):(.+?)\)\s*$", RegexOptions.IgnoreCase);
        private static readonly Regex R1C1 = new Regex(@"^R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?$", RegexOptions.IgnoreCase);
        private static readonly Regex A1 = new Regex(@"^\$?([A-Z]+)\$?(\d+)$", RegexOptions.IgnoreCase);

        public static object Evaluate(Cell cell, string formula)
        {
            var m = Call.Match(formula);
            if (!m.Success) return "#NAME?";
            int row = cell.Row.Index, column = cell.Column.Index;
            if (!Reference(m.Groups[2].Value, row, column, out var r1, out var c1) || !Reference(m.Groups[3].Value, row, column, out var r2, out var c2)) return "#REF!";
            var sheet = cell.Sheet;
            double sum = 0; int n = 0;
            for (int r = Math.Min(r1, r2); r <= Math.Max(r1, r2); r++)
                for (int c = Math.Min(c1, c2); c <= Math.Max(c1, c2); c++)
                {
                    if (r < 0 || c < 0 || r >= sheet.RowCount || c >= sheet.ColumnCount || (r == row && c == column)) continue;
                    var v = sheet.Cells[r, c].Value;
                    if (CellType.GeneralCellType.IsNumber(v)) { sum += Convert.ToDouble(v); n++; }
                }
            return m.Groups[1].Value.ToUpperInvariant() == "SUM" ? sum : (n == 0 ? (object)"#DIV/0!" : sum / n);
        }

        private static bool Reference(string text, int row, int column, out int r, out int c)
        {
            r = row; c = column;
            var m = R1C1.Match(text.Trim());
            if (m.Success) { r = Part(m.Groups[1].Value, row); c = Part(m.Groups[2].Value, column); return true; }
            m = A1.Match(text.Trim());
            if (!m.Success) return false;
            c = m.Groups[1].Value.ToUpperInvariant().Aggregate(0, (a, ch) => a * 26 + ch - 'A' + 1) - 1;
            r = int.Parse(m.Groups[2].Value, CultureInfo.InvariantCulture) - 1;
            return true;
        }

        private static int Part(string p, int here) =>
            p.Length == 0 ? here : p[0] == '[' ? here + int.Parse(p.Trim('[', ']'), CultureInfo.InvariantCulture) : int.Parse(p, CultureInfo.InvariantCulture) - 1;
    }
}
