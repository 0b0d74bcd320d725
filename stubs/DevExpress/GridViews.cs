// Stand-in for the DevExpress WinForms controls (not served): the grid view (a DataGridView with
// group rows) and the tile view (painted tiles from a template), built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.TableLayout;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum GridMenuType { User, Column, Group, Row, Footer, Summary }

    public class GridOptionsView
    {
        /// <summary>
        /// ShowGroupPanel is not read by this stub, so no group panel is ever shown; a DevExpress
        /// grid view shows one above the column headers while this option is true.
        /// </summary>
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public bool ShowColumnHeaders { get; set; } = true;
    }

    public class GridHitInfo
    {
        public int RowHandle { get; set; } = GridControl.InvalidRowHandle;
        public bool InRow => RowHandle != GridControl.InvalidRowHandle;
    }

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(GridMenuType menuType, GridHitInfo hitInfo, DXPopupMenu menu) { MenuType = menuType; HitInfo = hitInfo; Menu = menu; }
        public GridMenuType MenuType { get; }
        public GridHitInfo HitInfo { get; }
        public DXPopupMenu Menu { get; }
        public bool Allow { get; set; } = true;
    }

    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    /// <summary>Rows in columns, with a header row before each group when group columns are set.</summary>
    public class GridView : ColumnView
    {
        /// <summary>
        /// The table is always read-only, and this stub does not read OptionsBehavior,
        /// OptionsColumn.AllowEdit or any ColumnEdit editor other than a picture edit; a DevExpress
        /// grid view lets cells be edited with its default options.
        /// </summary>
        private readonly DataGridView table = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            AllowUserToResizeRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false,
            AutoGenerateColumns = false, BackgroundColor = SystemColors.Window, BorderStyle = System.Windows.Forms.BorderStyle.None,
        };
        private bool filling;

        public GridView()
        {
            table.SelectionChanged += (s, e) => { if (!filling) FocusedRowHandle = HandleOf(table.CurrentRow); };
            table.DoubleClick += (s, e) => RaiseDoubleClick();
            table.Click += (s, e) => RaiseClick();
            table.RowPostPaint += Table_RowPostPaint;
            table.CellMouseDown += Table_CellMouseDown;
        }

        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridColumnSortInfoCollection SortInfo { get; } = new GridColumnSortInfoCollection();
        public int GroupCount { get; set; }
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event RowCellCustomDrawEventHandler CustomDrawCell;

        internal override Control ViewControl => table;

        /// <summary>Groups are always shown expanded here.</summary>
        public void ExpandAllGroups() { }

        protected override IList<GridColumn> GroupColumns =>
            SortInfo.Take(GroupCount).Select(i => i.Column)
                .Concat(Columns.Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex)).Distinct().ToList();

        /// <summary>The shown cells' text of a row handle, in column order (a group row gives its header).</summary>
        public IList<string> GetShownRows() =>
            table.Rows.Cast<DataGridViewRow>().Select(r => r.Tag is string header ? header : string.Join(" | ", r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)))).ToList();

        private static int HandleOf(DataGridViewRow row) => row?.Tag is int handle ? handle : GridControl.InvalidRowHandle;

        protected override void ShowRows()
        {
            filling = true;
            try
            {
                var groups = GroupColumns;
                var shown = Columns.Where(c => c.Visible && !groups.Contains(c)).OrderBy(c => c.VisibleIndex).ToList();
                table.RowHeadersVisible = OptionsView.ShowIndicator;
                table.ColumnHeadersVisible = OptionsView.ShowColumnHeaders;
                table.Rows.Clear();
                table.Columns.Clear();
                foreach (var c in shown)
                {
                    DataGridViewColumn column = c.ColumnEdit is RepositoryItemPictureEdit
                        ? new DataGridViewImageColumn { ImageLayout = DataGridViewImageCellLayout.Zoom, DefaultCellStyle = { NullValue = null } }
                        : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                    column.HeaderText = c.GetCaption();
                    column.Width = c.Width;
                    column.Tag = c;
                    column.SortMode = DataGridViewColumnSortMode.NotSortable;
                    if (c.AppearanceCell.Font != null) column.DefaultCellStyle.Font = c.AppearanceCell.Font;
                    table.Columns.Add(column);
                }
                if (shown.Count > 0) table.Columns[table.Columns.Count - 1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                object[] lastKeys = null;
                for (int handle = 0; handle < Order.Count; handle++)
                {
                    var keys = groups.Select(g => GetValue(Order[handle], g)).ToArray();
                    for (int level = 0; level < groups.Count; level++)
                    {
                        if (lastKeys != null && Enumerable.Range(0, level + 1).All(i => Equals(lastKeys[i], keys[i]))) continue;
                        int count = Enumerable.Range(handle, Order.Count - handle).TakeWhile(h => Enumerable.Range(0, level + 1).All(i => Equals(GetValue(Order[h], groups[i]), keys[i]))).Count();
                        int index = table.Rows.Add();
                        // A group row is tagged with its header text instead of a row handle, so
                        // it has no handle and cannot be focused as a row; in DevExpress, group
                        // rows get negative row handles and can take focus.
                        table.Rows[index].Tag = new string(' ', level * 4) + GroupText(groups[level], keys[level], count);
                        table.Rows[index].DefaultCellStyle.BackColor = SystemColors.ControlLight;
                    }
                    lastKeys = keys;
                    int rowIndex = table.Rows.Add();
                    table.Rows[rowIndex].Tag = handle;
                    FillRow(table.Rows[rowIndex], handle);
                }
            }
            finally { filling = false; }
        }

        private void FillRow(DataGridViewRow row, int handle)
        {
            foreach (DataGridViewCell cell in row.Cells)
            {
                var column = (GridColumn)table.Columns[cell.ColumnIndex].Tag;
                var value = GetValue(Order[handle], column);
                cell.Value = cell is DataGridViewImageCell ? EditorImagesValue(value) : FormatValue(value, column);
                var appearance = new AppearanceObject();
                // CustomDrawCell is raised once, when the row is filled rather than on each paint,
                // and only the appearance's back and fore colors are kept; Handled is ignored,
                // while in DevExpress the event fires during painting and setting Handled skips
                // the default drawing.
                CustomDrawCell?.Invoke(this, new RowCellCustomDrawEventArgs(handle, column, value, appearance));
                if (!appearance.BackColor.IsEmpty) cell.Style.BackColor = appearance.BackColor;
                if (!appearance.ForeColor.IsEmpty) cell.Style.ForeColor = appearance.ForeColor;
            }
        }

        private static object EditorImagesValue(object value) =>
            value is Image || value == null ? value : value is byte[] bytes && bytes.Length > 0 ? Image.FromStream(new System.IO.MemoryStream(bytes)) : null;

        private static string FormatValue(object value, GridColumn column) =>
            value is IFormattable f && !string.IsNullOrEmpty(column.DisplayFormatString) ? f.ToString(column.DisplayFormatString, null) : Convert.ToString(value);

        public override void RefreshRow(int rowHandle)
        {
            var row = table.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => HandleOf(r) == rowHandle);
            if (row != null) FillRow(row, rowHandle);
        }

        protected override void OnFocusedRowChanged()
        {
            var row = table.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => HandleOf(r) == FocusedRowHandle);
            if (row == null || row == table.CurrentRow || row.Cells.Count == 0) return;
            filling = true;
            try { table.CurrentCell = row.Cells[0]; } finally { filling = false; }
        }

        private void Table_RowPostPaint(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            if (!(table.Rows[e.RowIndex].Tag is string header)) return;
            var bounds = new Rectangle(e.RowBounds.Left + (table.RowHeadersVisible ? table.RowHeadersWidth : 0), e.RowBounds.Top, e.RowBounds.Width, e.RowBounds.Height - 1);
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, bounds);
            using (var font = new Font(table.Font, FontStyle.Bold))
                TextRenderer.DrawText(e.Graphics, header, font, bounds, SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }

        private void Table_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Only right clicks on cells raise PopupMenuShowing, and always as a row menu;
            // DevExpress also raises it for column headers and other areas, each with its own menu
            // type.
            if (e.Button != MouseButtons.Right || e.RowIndex < 0) return;
            table.CurrentCell = table.Rows[e.RowIndex].Cells[Math.Max(0, e.ColumnIndex)];
            if (PopupMenuShowing == null) return;
            var args = ShowPopupMenu(HandleOf(table.Rows[e.RowIndex]));
            if (!args.Allow || args.Menu.Items.Count == 0) return;
            var strip = new ContextMenuStrip();
            foreach (var item in args.Menu.Items)
            {
                var entry = item;
                strip.Items.Add(entry.Caption, null, (s, a) => entry.PerformClick());
            }
            strip.Show(table, table.PointToClient(Cursor.Position));
        }

        /// <summary>Asks PopupMenuShowing for the menu of a row.</summary>
        public PopupMenuShowingEventArgs ShowPopupMenu(int rowHandle)
        {
            var args = new PopupMenuShowingEventArgs(GridMenuType.Row, new GridHitInfo { RowHandle = rowHandle }, new DXPopupMenu());
            PopupMenuShowing?.Invoke(this, args);
            return args;
        }
    }
}

namespace DevExpress.XtraGrid.Views.Tile
{
    public enum TileViewLayoutMode { Default, List, Kanban }

    public class TileViewOptionsTiles
    {
        public Size ItemSize { get; set; } = new Size(248, 120);
        public TileViewLayoutMode LayoutMode { get; set; }
        /// <summary>
        /// The layout in this stub does not read Orientation, RowCount, GroupTextPadding or the
        /// content alignments, and it always stacks tiles downward with vertical scrolling; in
        /// DevExpress these options shape how tiles are arranged.
        /// </summary>
        public Orientation Orientation { get; set; } = Orientation.Horizontal;
        public Padding Padding { get; set; } = new Padding(12);
        public Padding ItemPadding { get; set; } = new Padding(4);
        public Padding GroupTextPadding { get; set; }
        public int RowCount { get; set; }
        public int ColumnCount { get; set; }
        public int IndentBetweenItems { get; set; } = 8;
        public int IndentBetweenGroups { get; set; } = 16;
        public VertAlignment VerticalContentAlignment { get; set; }
        public HorzAlignment HorizontalContentAlignment { get; set; }
    }

    /// <summary>The tile view's special columns; a new group column regroups the view's rows at once.</summary>
    public class TileViewColumns
    {
        private GridColumn groupColumn;
        internal TileView Owner;
        public GridColumn GroupColumn { get => groupColumn; set { groupColumn = value; Owner?.RefreshData(); } }
        /// <summary>
        /// CheckedColumn and BackgroundImageColumn are not read by this stub; in DevExpress, they
        /// supply each tile's checked state and background image from the row's values.
        /// </summary>
        public GridColumn CheckedColumn { get; set; }
        public GridColumn BackgroundImageColumn { get; set; }
    }

    /// <summary>An element of the tile template; its text is the value of its Column in each row.</summary>
    public class TileViewItemElement : TileItemElement
    {
        public GridColumn Column { get; set; }
    }

    public class TileViewItemElementCollection : List<TileViewItemElement>
    {
        public TileViewItemElement this[string name] => this.FirstOrDefault(e => e.Name == name);
    }

    /// <summary>The tile of one row.</summary>
    public class TileViewItem
    {
        internal TileViewItem(TileView view, int rowHandle) { View = view; RowHandle = rowHandle; }
        public TileView View { get; }
        public int RowHandle { get; }
        public TileItemAppearances AppearanceItem { get; } = new TileItemAppearances();
        public List<TileItemElement> Elements { get; } = new List<TileItemElement>();
        public bool Checked { get; set; }
        internal Rectangle Bounds;
    }

    public class TileViewItemCustomizeEventArgs : EventArgs
    {
        public TileViewItemCustomizeEventArgs(TileViewItem item) { Item = item; }
        public TileViewItem Item { get; }
        public int RowHandle => Item.RowHandle;
    }

    public delegate void TileViewItemCustomizeEventHandler(object sender, TileViewItemCustomizeEventArgs e);

    public class TileViewItemClickEventArgs : EventArgs
    {
        public TileViewItemClickEventArgs(TileViewItem item) { Item = item; }
        public TileViewItem Item { get; }
    }

    public delegate void TileViewItemClickEventHandler(object sender, TileViewItemClickEventArgs e);

    /// <summary>One tile a row, laid out in rows of ItemSize (one column in list mode), after a header for each group.</summary>
    public class TileView : ColumnView
    {
        private readonly TilePanel panel;
        private readonly List<TileViewItem> items = new List<TileViewItem>();
        private readonly List<Tuple<Rectangle, string>> headers = new List<Tuple<Rectangle, string>>();

        public TileView() { panel = new TilePanel(this); ColumnSet = new TileViewColumns { Owner = this }; }

        public TileViewItemElementCollection TileTemplate { get; } = new TileViewItemElementCollection();
        public List<TableColumnDefinition> TileColumns { get; } = new List<TableColumnDefinition>();
        public List<TableRowDefinition> TileRows { get; } = new List<TableRowDefinition>();
        public TileViewOptionsTiles OptionsTiles { get; } = new TileViewOptionsTiles();
        public TileViewColumns ColumnSet { get; }
        public event TileViewItemCustomizeEventHandler ItemCustomize;
        public event TileViewItemClickEventHandler ItemClick;

        internal override Control ViewControl => panel;

        /// <summary>The tiles shown, in order.</summary>
        public IReadOnlyList<TileViewItem> Items => items;
        /// <summary>The group headers shown, in order.</summary>
        public IEnumerable<string> GroupHeaders => headers.Select(h => h.Item2);

        protected override IList<GridColumn> GroupColumns =>
            ColumnSet.GroupColumn == null ? new List<GridColumn>() : new List<GridColumn> { ColumnSet.GroupColumn };

        protected override void ShowRows()
        {
            items.Clear();
            for (int handle = 0; handle < Order.Count; handle++) items.Add(BuildItem(handle));
            LayoutTiles();
        }

        private TileViewItem BuildItem(int handle)
        {
            var item = new TileViewItem(this, handle);
            item.AppearanceItem.Normal.BackColor = Appearance.ItemNormal.BackColor;
            item.AppearanceItem.Normal.ForeColor = Appearance.ItemNormal.ForeColor;
            item.AppearanceItem.Normal.Font = Appearance.ItemNormal.Font;
            foreach (var template in TileTemplate)
            {
                var element = template.CloneLayout();
                if (template.Column != null)
                {
                    var value = GetValue(Order[handle], template.Column);
                    var image = value is Image || value is byte[] ? EditorImage(value) : null;
                    if (image != null) { element.Image = image; element.Text = null; }
                    else element.Text = Convert.ToString(value);
                }
                item.Elements.Add(element);
            }
            // Checked here only marks the focused tile, and the view draws it with a blue frame;
            // in DevExpress, a tile's checked state comes from ColumnSet.CheckedColumn instead.
            item.Checked = handle == FocusedRowHandle;
            ItemCustomize?.Invoke(this, new TileViewItemCustomizeEventArgs(item));
            return item;
        }

        private static Image EditorImage(object value)
        {
            if (value is Image image) return image;
            try { return Image.FromStream(new System.IO.MemoryStream((byte[])value)); } catch (ArgumentException) { return null; }
        }

        internal void LayoutTiles()
        {
            headers.Clear();
            var pad = OptionsTiles.Padding;
            int width = Math.Max(OptionsTiles.ItemSize.Width, panel.ClientSize.Width - pad.Horizontal - SystemInformation.VerticalScrollBarWidth);
            // Kanban mode is laid out the same as Default in this stub.
            bool list = OptionsTiles.LayoutMode == TileViewLayoutMode.List || OptionsTiles.ColumnCount == 1;
            var size = new Size(list ? width : OptionsTiles.ItemSize.Width, OptionsTiles.ItemSize.Height);
            int x = pad.Left, y = pad.Top, gap = OptionsTiles.IndentBetweenItems;
            object lastKey = null;
            for (int i = 0; i < items.Count; i++)
            {
                if (ColumnSet.GroupColumn != null)
                {
                    var key = GetValue(Order[i], ColumnSet.GroupColumn);
                    if (i == 0 || !Equals(key, lastKey))
                    {
                        if (i > 0) { y += size.Height + OptionsTiles.IndentBetweenGroups; }
                        int count = Enumerable.Range(i, items.Count - i).TakeWhile(h => Equals(GetValue(Order[h], ColumnSet.GroupColumn), key)).Count();
                        headers.Add(Tuple.Create(new Rectangle(pad.Left, y, width, panel.Font.Height + 8), GroupText(ColumnSet.GroupColumn, key, count)));
                        y += panel.Font.Height + 8;
                        x = pad.Left;
                        lastKey = key;
                    }
                }
                if (x > pad.Left && x + size.Width > pad.Left + width) { x = pad.Left; y += size.Height + gap; }
                items[i].Bounds = new Rectangle(new Point(x, y), size);
                x += size.Width + gap;
            }
            panel.AutoScrollMinSize = new Size(0, y + size.Height + pad.Bottom);
            panel.Invalidate();
        }

        public override void RefreshRow(int rowHandle)
        {
            if (rowHandle < 0 || rowHandle >= items.Count) return;
            var bounds = items[rowHandle].Bounds;
            items[rowHandle] = BuildItem(rowHandle);
            items[rowHandle].Bounds = bounds;
            panel.Invalidate();
        }

        protected override void OnFocusedRowChanged()
        {
            foreach (var item in items) item.Checked = item.RowHandle == FocusedRowHandle;
            panel.Invalidate();
        }

        /// <summary>Focuses the tile of a row and raises ItemClick for it, as a click on it does.</summary>
        public void PerformItemClick(int rowHandle)
        {
            if (rowHandle < 0 || rowHandle >= items.Count) return;
            FocusedRowHandle = rowHandle;
            ItemClick?.Invoke(this, new TileViewItemClickEventArgs(items[rowHandle]));
            RaiseClick();
        }

        private sealed class TilePanel : ScrollableControl
        {
            private readonly TileView view;
            public TilePanel(TileView view) { this.view = view; Dock = DockStyle.Fill; AutoScroll = true; DoubleBuffered = true; BackColor = SystemColors.Window; }

            protected override void OnResize(EventArgs e) { base.OnResize(e); view.LayoutTiles(); }

            protected override void OnPaint(PaintEventArgs e)
            {
                base.OnPaint(e);
                if (!view.Appearance.EmptySpace.BackColor.IsEmpty) e.Graphics.Clear(view.Appearance.EmptySpace.BackColor);
                e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
                using (var bold = new Font(Font, FontStyle.Bold))
                    foreach (var header in view.headers)
                        TextRenderer.DrawText(e.Graphics, header.Item2, bold, header.Item1, ForeColor, TextFormatFlags.VerticalCenter);
                foreach (var item in view.items)
                {
                    TilePainter.Paint(e.Graphics, item.Bounds, item.AppearanceItem.Normal, item.Elements, view.TileColumns, view.TileRows, Font, view.OptionsTiles.ItemPadding);
                    if (item.Checked)
                        using (var pen = new Pen(Color.DodgerBlue, 2)) e.Graphics.DrawRectangle(pen, Rectangle.Inflate(item.Bounds, -1, -1));
                }
            }

            private TileViewItem HitTest(Point p)
            {
                p.Offset(-AutoScrollPosition.X, -AutoScrollPosition.Y);
                return view.items.FirstOrDefault(i => i.Bounds.Contains(p));
            }

            protected override void OnMouseDown(MouseEventArgs e)
            {
                base.OnMouseDown(e);
                Focus();
                var item = HitTest(e.Location);
                if (item == null) return;
                if (e.Button == MouseButtons.Left) view.PerformItemClick(item.RowHandle);
                else view.FocusedRowHandle = item.RowHandle;
            }

            protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); view.RaiseDoubleClick(); }
        }
    }
}
