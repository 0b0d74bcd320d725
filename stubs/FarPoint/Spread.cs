// Stand-in for the FarPoint Spread grid, which is not served: the grid control on WinForms. It
// paints the active sheet with its headers, styles, borders, spans and selection, scrolls, moves
// the active cell by mouse and keys and edits unlocked cells in place. Own code written from the
// suite's callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Appearance = FarPoint.Win.Spread.Appearance;
using FarPoint.Win.Spread.CellType;

namespace FarPoint.Win.Spread
{
    /// <summary>An action that the grid or its owner performs with the grid's view as sender.</summary>
    public abstract class Action
    {
        public abstract void PerformAction(object sender);
    }

    /// <summary>The view of a grid; actions get it as their sender.</summary>
    public class SpreadView
    {
        internal readonly Dictionary<int, Image> Images = new Dictionary<int, Image>();
        internal SpreadView(FpSpread owner) { Owner = owner; }
        public FpSpread Owner { get; }
        public void SetImage(int index, Image image) { Images[index] = image; Owner.Invalidate(); }
    }

    public class SheetViewCollection : IEnumerable
    {
        private readonly FpSpread _owner; private readonly List<SheetView> _sheets = new List<SheetView>();
        internal SheetViewCollection(FpSpread owner) { _owner = owner; }
        public SheetView this[int index] => _sheets[index];
        public int Count => _sheets.Count;
        public void Add(SheetView sheet) { sheet.FpSpread = _owner; _sheets.Add(sheet); _owner.Invalidate(); }
        public void AddRange(SheetView[] sheets) { foreach (var s in sheets) Add(s); }
        public IEnumerator GetEnumerator() => _sheets.GetEnumerator();
    }

    public class NamedStyleCollection : IEnumerable
    {
        private readonly List<NamedStyle> _styles = new List<NamedStyle>();
        public NamedStyle this[string name] => _styles.FirstOrDefault(s => s.Name == name);
        public int Count => _styles.Count;
        public int Add(NamedStyle style) { _styles.Add(style); return _styles.Count - 1; }
        public void AddRange(NamedStyle[] styles) { _styles.AddRange(styles); }
        public IEnumerator GetEnumerator() => _styles.GetEnumerator();
    }

    public partial class FpSpread : Control, ISupportInitialize
    {
        private readonly VScrollBar _vScroll = new VScrollBar();
        private readonly HScrollBar _hScroll = new HScrollBar();
        private readonly TextBox _editor = new TextBox { Visible = false, BorderStyle = System.Windows.Forms.BorderStyle.None };
        private readonly Dictionary<CursorType, Cursor> _cursors = new Dictionary<CursorType, Cursor>();
        private readonly SpreadView _view;
        private int _layoutSuspended, _activeSheetIndex;
        private Point _editing = new Point(-1, -1);

        public FpSpread()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            Sheets = new SheetViewCollection(this);
            _view = new SpreadView(this);
            BackColor = SystemColors.Window;
            _vScroll.Dock = DockStyle.Right; _hScroll.Dock = DockStyle.Bottom;
            _vScroll.Scroll += (s, e) => Invalidate(); _hScroll.Scroll += (s, e) => Invalidate();
            _editor.KeyDown += EditorKeyDown;
            _editor.Leave += (s, e) => EndEdit(true);
            Controls.AddRange(new Control[] { _vScroll, _hScroll, _editor });
        }

        public SheetViewCollection Sheets { get; }
        public NamedStyleCollection NamedStyles { get; } = new NamedStyleCollection();
        public ScrollBarPolicy HorizontalScrollBarPolicy { get; set; }
        public ScrollBarPolicy VerticalScrollBarPolicy { get; set; }
        public System.Windows.Forms.BorderStyle BorderStyle { get; set; } = System.Windows.Forms.BorderStyle.Fixed3D;

        public int ActiveSheetIndex { get => _activeSheetIndex; set { _activeSheetIndex = value; Invalidate(); } }
        public SheetView ActiveSheet
        {
            get => _activeSheetIndex < Sheets.Count ? Sheets[_activeSheetIndex] : null;
            set { for (int i = 0; i < Sheets.Count; i++) if (Sheets[i] == value) ActiveSheetIndex = i; }
        }

        public SpreadView GetRootWorkbook() => _view;

        public bool IsLayoutSuspended => _layoutSuspended > 0;
        public new void SuspendLayout() { _layoutSuspended++; base.SuspendLayout(); }
        public new void ResumeLayout() => ResumeLayout(true);
        public new void ResumeLayout(bool performLayout) { if (_layoutSuspended > 0) _layoutSuspended--; base.ResumeLayout(performLayout); Invalidate(); }

        /// <summary>The same cursor for one area of the control; Normal covers the cells.</summary>
        public void SetCursor(CursorType type, Cursor cursor) { _cursors[type] = cursor; if (type == CursorType.Normal) Cursor = cursor; }

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        // ----- layout -----
        private int RowHeaderWidth => ActiveSheet?.RowHeader.Visible == true ? (int)ActiveSheet.RowHeader.Columns.Default.Width : 0;
        private int ColumnHeaderHeight => ActiveSheet?.ColumnHeader.Visible == true ? (int)ActiveSheet.ColumnHeader.Area.Rows.Sum(r => r.Size) : 0;
        private int TopRow => _vScroll.Visible ? _vScroll.Value : 0;
        private int LeftColumn => _hScroll.Visible ? _hScroll.Value : 0;

        /// <summary>The cell area of the one viewport this grid has.</summary>
        public Rectangle GetViewportRectangle(int rowViewportIndex, int columnViewportIndex)
        {
            int w = ClientSize.Width - RowHeaderWidth - (_vScroll.Visible ? _vScroll.Width : 0);
            int h = ClientSize.Height - ColumnHeaderHeight - (_hScroll.Visible ? _hScroll.Height : 0);
            return new Rectangle(RowHeaderWidth, ColumnHeaderHeight, Math.Max(0, w), Math.Max(0, h));
        }

        /// <summary>Scrolls so that the row stands at the top of the viewport.</summary>
        public void ShowRow(int rowViewportIndex, int row, VerticalPosition position)
        {
            // Both the viewport index and the position are ignored. When the vertical bar is
            // shown, the row is always scrolled to the top. In Spread, the VerticalPosition
            // decides where the row ends up, such as nearest, centered or at the bottom.
            UpdateScrollBars();
            if (_vScroll.Visible) _vScroll.Value = Math.Max(_vScroll.Minimum, Math.Min(row, _vScroll.Maximum));
            Invalidate();
        }

        private void UpdateScrollBars()
        {
            var sheet = ActiveSheet;
            if (sheet == null) { _vScroll.Visible = _hScroll.Visible = false; return; }
            float rows = Enumerable.Range(0, sheet.RowCount).Where(sheet.GetRowVisible).Sum(r => sheet.Data.Rows[r].Size);
            float cols = Enumerable.Range(0, sheet.ColumnCount).Where(sheet.GetColumnVisible).Sum(c => sheet.Data.Columns[c].Size);
            _vScroll.Visible = VerticalScrollBarPolicy == ScrollBarPolicy.Always || (VerticalScrollBarPolicy == ScrollBarPolicy.AsNeeded && rows > ClientSize.Height - ColumnHeaderHeight);
            _hScroll.Visible = HorizontalScrollBarPolicy == ScrollBarPolicy.Always || (HorizontalScrollBarPolicy == ScrollBarPolicy.AsNeeded && cols > ClientSize.Width - RowHeaderWidth);
            _vScroll.Maximum = Math.Max(0, sheet.RowCount - 1); _vScroll.LargeChange = 1;
            _hScroll.Maximum = Math.Max(0, sheet.ColumnCount - 1); _hScroll.LargeChange = 1;
        }

        /// <summary>The visible rows or columns from the first scrolled-in one, with their offsets, up to the given extent.</summary>
        private List<KeyValuePair<int, Rectangle>> Lines(bool rows, int extent)
        {
            var sheet = ActiveSheet; var list = new List<KeyValuePair<int, Rectangle>>();
            int pos = rows ? ColumnHeaderHeight : RowHeaderWidth;
            int count = rows ? sheet.RowCount : sheet.ColumnCount;
            for (int i = rows ? TopRow : LeftColumn; i < count && pos < extent; i++)
            {
                if (rows ? !sheet.GetRowVisible(i) : !sheet.GetColumnVisible(i)) continue;
                int size = (int)(rows ? sheet.Data.Rows[i].Size : sheet.Data.Columns[i].Size);
                if (size <= 0) continue;
                list.Add(new KeyValuePair<int, Rectangle>(i, rows ? new Rectangle(0, pos, 0, size) : new Rectangle(pos, 0, size, 0)));
                pos += size;
            }
            return list;
        }

        private Rectangle CellRect(List<KeyValuePair<int, Rectangle>> rows, List<KeyValuePair<int, Rectangle>> cols, CellRange span)
        {
            var rs = rows.Where(p => p.Key >= span.Row && p.Key < span.Row + span.RowCount).Select(p => p.Value).ToList();
            var cs = cols.Where(p => p.Key >= span.Column && p.Key < span.Column + span.ColumnCount).Select(p => p.Value).ToList();
            if (rs.Count == 0 || cs.Count == 0) return Rectangle.Empty;
            return Rectangle.FromLTRB(cs.Min(c => c.Left), rs.Min(r => r.Top), cs.Max(c => c.Right), rs.Max(r => r.Bottom));
        }

        /// <summary>Colors, font and alignment of a cell: its own, else its row's, its column's, the sheet's default, the control's.</summary>
        internal Appearance Resolve(SheetView sheet, int row, int column, out ComplexBorder border)
        {
            LineData r = sheet.Data.Rows[row], c = sheet.Data.Columns[column];
            var cell = r.Cell(c, false) ?? new CellData();
            var d = sheet.DefaultStyle;
            border = cell.Border ?? r.Border ?? c.Border;
            Color Pick(params Color[] colors) => colors.FirstOrDefault(x => !x.IsEmpty);
            return new Appearance
            {
                Font = cell.Font ?? r.Font ?? c.Font ?? d.Font ?? Font,
                BackColor = Pick(cell.BackColor, r.BackColor, c.BackColor, d.BackColor, BackColor),
                ForeColor = Pick(cell.ForeColor, r.ForeColor, c.ForeColor, d.ForeColor, ForeColor),
                HorizontalAlignment = new[] { cell.HorizontalAlignment, r.HorizontalAlignment, c.HorizontalAlignment, d.HorizontalAlignment }.FirstOrDefault(a => a != 0),
                VerticalAlignment = new[] { cell.VerticalAlignment, r.VerticalAlignment, c.VerticalAlignment, d.VerticalAlignment }.FirstOrDefault(a => a != 0),
            };
        }

        internal static IRenderer RendererOf(StyleInfo style) => style.Renderer ?? style.CellType as IRenderer ?? new GeneralCellType();

        // ----- painting -----
        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics; var sheet = ActiveSheet;
            if (sheet == null) { g.Clear(BackColor); return; }
            UpdateScrollBars();
            g.Clear(sheet.GrayAreaBackColor);
            var rows = Lines(true, ClientSize.Height); var cols = Lines(false, ClientSize.Width);
            // Every cell is painted with the renderer from the sheet's default style, so a cell
            // type set on a cell, row or column does not change how it looks here. Spread paints
            // each cell with its own cell type.
            var renderer = RendererOf(sheet.DefaultStyle);
            var headerLook = new Appearance { BackColor = SystemColors.Control, ForeColor = SystemColors.ControlText, Font = Font, HorizontalAlignment = CellHorizontalAlignment.Center, VerticalAlignment = CellVerticalAlignment.Center };
            using (var grid = new Pen(Color.LightGray))
            {
                foreach (var rp in rows)
                    foreach (var cp in cols)
                    {
                        var span = sheet.GetSpanCell(rp.Key, cp.Key);
                        if (span.Row != rp.Key && rows.Any(p => p.Key == span.Row) || span.Column != cp.Key && cols.Any(p => p.Key == span.Column)) continue;
                        var rect = CellRect(rows, cols, span);
                        var look = Resolve(sheet, span.Row, span.Column, out var border);
                        renderer.PaintCell(g, rect, look, sheet.Cells[span.Row, span.Column].Value, sheet.IsSelected(span.Row, span.Column), sheet.Cells[span.Row, span.Column].Locked, 1f);
                        g.DrawRectangle(grid, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                        border?.Draw(g, rect, 1f);
                        if (span.Row == sheet.ActiveRowIndex && span.Column == sheet.ActiveColumnIndex && Focused)
                            using (var pen = new Pen(SystemColors.HotTrack, 2)) g.DrawRectangle(pen, rect.X + 1, rect.Y + 1, rect.Width - 2, rect.Height - 2);
                    }
                if (ColumnHeaderHeight > 0)
                    foreach (var cp in cols)
                    {
                        var rect = new Rectangle(cp.Value.X, 0, cp.Value.Width, ColumnHeaderHeight);
                        renderer.PaintCell(g, rect, headerLook, sheet.ColumnHeader.Caption(cp.Key), false, true, 1f);
                        g.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                    }
                if (RowHeaderWidth > 0)
                    foreach (var rp in rows)
                    {
                        var rect = new Rectangle(0, rp.Value.Y, RowHeaderWidth, rp.Value.Height);
                        // Row header captions are always the row number counted from 1. Text set
                        // on Spread's row header cells is not shown here, unlike in Spread.
                        renderer.PaintCell(g, rect, headerLook, (rp.Key + 1).ToString(), false, true, 1f);
                        g.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                    }
                if (RowHeaderWidth > 0 && ColumnHeaderHeight > 0)
                {
                    var corner = sheet.SheetCornerStyle;
                    RendererOf(corner).PaintCell(g, new Rectangle(0, 0, RowHeaderWidth, ColumnHeaderHeight),
                        new Appearance { BackColor = corner.BackColor, ForeColor = corner.ForeColor, Font = corner.Font ?? Font, HorizontalAlignment = CellHorizontalAlignment.Center, VerticalAlignment = CellVerticalAlignment.Center }, null, false, true, 1f);
                }
            }
            if (BorderStyle != System.Windows.Forms.BorderStyle.None) ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken);
        }

        // ----- mouse and keys -----
        private bool HitCell(Point p, out int row, out int column)
        {
            row = column = -1;
            if (ActiveSheet == null) return false;
            var r = Lines(true, ClientSize.Height).FirstOrDefault(x => p.Y >= x.Value.Top && p.Y < x.Value.Bottom);
            var c = Lines(false, ClientSize.Width).FirstOrDefault(x => p.X >= x.Value.Left && p.X < x.Value.Right);
            if (r.Value.IsEmpty || c.Value.IsEmpty) return false;
            var span = ActiveSheet.GetSpanCell(r.Key, c.Key);
            row = span.Row; column = span.Column;
            return p.X >= RowHeaderWidth && p.Y >= ColumnHeaderHeight;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var area = e.X < RowHeaderWidth ? (e.Y < ColumnHeaderHeight ? CursorType.Corner : CursorType.RowHeader) : e.Y < ColumnHeaderHeight ? CursorType.ColumnHeader : CursorType.Normal;
            if (_cursors.TryGetValue(area, out var cursor) || _cursors.TryGetValue(CursorType.Normal, out cursor)) Cursor = cursor;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            EndEdit(true);
            if (!HitCell(e.Location, out var row, out var column)) return;
            var sheet = ActiveSheet;
            sheet.Selections.Clear();
            if (sheet.SelectionUnit == Model.SelectionUnit.Row) sheet.AddSelection(row, 0, 1, sheet.ColumnCount);
            sheet.SetActiveCell(row, column);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (HitCell(e.Location, out var row, out var column)) BeginEdit(row, column, null);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (_vScroll.Visible) _vScroll.Value = Math.Max(0, Math.Min(_vScroll.Maximum, _vScroll.Value - Math.Sign(e.Delta) * 3));
            Invalidate();
        }

        protected override bool IsInputKey(Keys keyData) =>
            (keyData & Keys.KeyCode) is Keys.Up or Keys.Down or Keys.Left or Keys.Right or Keys.Enter || base.IsInputKey(keyData);

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            var sheet = ActiveSheet;
            if (sheet == null || sheet.RowCount == 0 || sheet.ColumnCount == 0) return;
            int dr = e.KeyCode == Keys.Down || e.KeyCode == Keys.Enter ? 1 : e.KeyCode == Keys.Up ? -1 : 0;
            int dc = e.KeyCode == Keys.Right || e.KeyCode == Keys.Tab ? 1 : e.KeyCode == Keys.Left ? -1 : 0;
            if (e.KeyCode == Keys.F2) { BeginEdit(sheet.ActiveRowIndex, sheet.ActiveColumnIndex, null); return; }
            if (dr == 0 && dc == 0) return;
            int row = sheet.ActiveRowIndex, column = sheet.ActiveColumnIndex;
            do row += dr; while (row >= 0 && row < sheet.RowCount && !sheet.GetRowVisible(row));
            do column += dc; while (column >= 0 && column < sheet.ColumnCount && !sheet.GetColumnVisible(column));
            if (row < 0 || row >= sheet.RowCount || column < 0 || column >= sheet.ColumnCount) return;
            sheet.SetActiveCell(row, column);
            if (_vScroll.Visible && row < _vScroll.Value) _vScroll.Value = row;
            if (_vScroll.Visible && !Lines(true, ClientSize.Height).Any(p => p.Key == row && p.Value.Bottom <= GetViewportRectangle(0, 0).Bottom)) _vScroll.Value = Math.Min(_vScroll.Maximum, _vScroll.Value + 1);
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            var sheet = ActiveSheet;
            if (sheet != null && !char.IsControl(e.KeyChar)) BeginEdit(sheet.ActiveRowIndex, sheet.ActiveColumnIndex, e.KeyChar.ToString());
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }

        // ----- editing -----
        private void BeginEdit(int row, int column, string typed)
        {
            var sheet = ActiveSheet;
            if (sheet.OperationMode == OperationMode.ReadOnly || sheet.Cells[row, column].Locked) return;
            var rect = CellRect(Lines(true, ClientSize.Height), Lines(false, ClientSize.Width), sheet.GetSpanCell(row, column));
            if (rect.IsEmpty) return;
            _editing = new Point(column, row);
            var look = Resolve(sheet, row, column, out _);
            _editor.Font = look.Font; _editor.BackColor = look.BackColor; _editor.ForeColor = look.ForeColor;
            _editor.Bounds = Rectangle.Inflate(rect, -2, -2);
            _editor.Text = typed ?? sheet.Cells[row, column].Text;
            _editor.Visible = true; _editor.Focus();
            _editor.SelectionStart = _editor.Text.Length;
        }

        private void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter) { EndEdit(true); Focus(); e.Handled = true; }
            else if (e.KeyCode == Keys.Escape) { EndEdit(false); Focus(); e.Handled = true; }
        }

        private void EndEdit(bool commit)
        {
            if (_editing.Y < 0) return;
            var at = _editing; _editing = new Point(-1, -1);
            _editor.Visible = false;
            var sheet = ActiveSheet;
            if (commit && sheet != null && at.Y < sheet.RowCount && at.X < sheet.ColumnCount)
            {
                // The typed text is parsed with the cell type of the sheet's default style only,
                // so a cell type set on the cell, row or column does not take part. Spread edits
                // and parses with the cell's own cell type.
                var type = sheet.DefaultStyle.CellType ?? new GeneralCellType();
                sheet.Cells[at.Y, at.X].Value = type.Parse(_editor.Text);
            }
            Invalidate();
        }
    }
}
