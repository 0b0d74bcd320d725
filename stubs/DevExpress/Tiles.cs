// Stand-in for the DevExpress WinForms controls (not served): tiles and their elements, the tile
// control with its groups, and the painter that both it and the grid's tile view use.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.TableLayout;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// Imitates the DevExpress tile control. Groups of tiles are laid out in rows that wrap at the
    /// control's width and scroll vertically. TilePainter draws each tile's background and its
    /// elements in table cells, and a click raises ItemClick. A radio group can scroll the control
    /// to a chosen group.
    /// </summary>
    public enum TileItemContentAlignment { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight, Manual }
    public enum TileItemImageScaleMode { Default, NoScale, Stretch, ZoomInside, ZoomOutside, Squeeze, StretchHorizontal, StretchVertical }
    public enum TileItemSize { Default, Small, Medium, Wide, Large }

    public class TileItemAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
        public AppearanceObject Hovered { get; } = new AppearanceObject();
        public AppearanceObject Selected { get; } = new AppearanceObject();
    }

    public class TileItemElementImageOptions
    {
        public Image Image { get; set; }
        public Point ImageLocation { get; set; }
        public TileItemContentAlignment ImageAlignment { get; set; }
        public TileItemImageScaleMode ImageScaleMode { get; set; }
        public Size ImageSize { get; set; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
    }

    /// <summary>A text and an image drawn into one cell of a tile.</summary>
    public class TileItemElement
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public bool TextVisible { get; set; } = true;
        public bool ImageVisible { get; set; } = true;
        public int ColumnIndex { get; set; }
        public int RowIndex { get; set; }
        public int ColumnSpan { get; set; } = 1;
        public int RowSpan { get; set; } = 1;
        public Point TextLocation { get; set; }
        public TileItemContentAlignment TextAlignment { get; set; }
        public TileItemAppearances Appearance { get; private set; } = new TileItemAppearances();
        public TileItemElementImageOptions ImageOptions { get; } = new TileItemElementImageOptions();

        /// <summary>A copy of the element for one tile, with its own appearance.</summary>
        public TileItemElement CloneLayout()
        {
            var copy = (TileItemElement)MemberwiseClone();
            copy.Appearance = new TileItemAppearances();
            copy.Appearance.Normal.BackColor = Appearance.Normal.BackColor;
            copy.Appearance.Normal.ForeColor = Appearance.Normal.ForeColor;
            copy.Appearance.Normal.Font = Appearance.Normal.Font;
            return copy;
        }
    }

    /// <summary>One tile: its colours, check state and elements.</summary>
    public class TileItem : Component
    {
        private bool isChecked;
        public bool Checked { get => isChecked; set { isChecked = value; Group?.Control?.Invalidate(); } }
        public TileItemSize ItemSize { get; set; }
        public object Tag { get; set; }
        public string Text { get; set; }
        public TileItemAppearances AppearanceItem { get; } = new TileItemAppearances();
        public List<TileItemElement> Elements { get; } = new List<TileItemElement>();
        internal TileGroup Group;
        internal Rectangle Bounds;
    }

    public class TileItemCollection : List<TileItem>
    {
        internal TileGroup Owner;
        public new void Add(TileItem item) { item.Group = Owner; base.Add(item); Owner?.Control?.LayoutTiles(); }
        public new void Clear() { base.Clear(); Owner?.Control?.LayoutTiles(); }
    }

    public class TileGroup : Component
    {
        public TileGroup() { Items = new TileItemCollection { Owner = this }; }
        public string Name { get; set; }
        public string Text { get; set; }
        public TileItemCollection Items { get; }
        internal TileControl Control;
        internal Rectangle Bounds;
    }

    public class TileGroupCollection : List<TileGroup>
    {
        internal TileControl Owner;
        public new void Add(TileGroup group) { group.Control = Owner; base.Add(group); Owner.LayoutTiles(); }
        public void AddRange(TileGroup[] groups) { foreach (var g in groups) Add(g); }
    }

    public class TileItemEventArgs : EventArgs
    {
        public TileItemEventArgs(TileItem item) { Item = item; }
        public TileItem Item { get; }
    }

    public delegate void TileItemClickEventHandler(object sender, TileItemEventArgs e);

    /// <summary>Tiles in groups, laid out in columns of ItemSize, scrolled vertically; a click raises ItemClick.</summary>
    public class TileControl : ScrollableControl, ISupportInitialize
    {
        public TileControl() { Groups = new TileGroupCollection { Owner = this }; AutoScroll = true; DoubleBuffered = true; BackColor = Color.White; }
        public TileGroupCollection Groups { get; }
        public int ItemSize { get; set; } = 60;
        public int IndentBetweenItems { get; set; } = 6;
        public int IndentBetweenGroups { get; set; } = 12;
        public int MaxId { get; set; }
        public bool AllowDrag { get; set; }
        public bool AllowSelectedItem { get; set; }
        public bool ShowGroupText { get; set; }
        /// <summary>
        /// Orientation is never read, so groups always stack top to bottom with vertical scrolling,
        /// unlike DevExpress, where a horizontal orientation places groups side by side. AllowDrag,
        /// AllowSelectedItem and MaxId are also unused.
        /// </summary>
        public Orientation Orientation { get; set; } = Orientation.Vertical;
        public AppearanceObject AppearanceText { get; } = new AppearanceObject();
        public event TileItemClickEventHandler ItemClick;
        public void BeginInit() { }
        public void EndInit() { LayoutTiles(); }

        internal void LayoutTiles()
        {
            int width = Math.Max(ItemSize * 2, ClientSize.Width - Padding.Horizontal - 4);
            int y = Padding.Top + 4;
            foreach (var group in Groups)
            {
                int top = y;
                if (ShowGroupText && !string.IsNullOrEmpty(group.Text)) y += Font.Height + 4;
                int x = Padding.Left + 4, rowHeight = 0;
                foreach (var item in group.Items)
                {
                    // Every tile here is ItemSize/2 high, and Small is as wide as Medium. With
                    // ItemSize 60 and IndentBetweenItems 6, a Medium tile is 60 by 30 and a Wide
                    // or Large tile 126 by 30, unlike DevExpress, where a Medium tile is square,
                    // Large is twice as high and Small is smaller.
                    int w = item.ItemSize == TileItemSize.Wide || item.ItemSize == TileItemSize.Large ? ItemSize * 2 + IndentBetweenItems : ItemSize;
                    int h = ItemSize / 2;
                    if (x + w > width && x > Padding.Left + 4) { x = Padding.Left + 4; y += rowHeight + IndentBetweenItems; rowHeight = 0; }
                    item.Bounds = new Rectangle(x, y, w, h);
                    x += w + IndentBetweenItems;
                    rowHeight = Math.Max(rowHeight, h);
                }
                y += rowHeight;
                group.Bounds = new Rectangle(0, top, width, y - top);
                y += IndentBetweenGroups;
            }
            AutoScrollMinSize = new Size(0, y);
            Invalidate();
        }

        /// <summary>Scrolls a group into view.</summary>
        public void ShowGroup(TileGroup group) => AutoScrollPosition = new Point(0, group.Bounds.Top);

        protected override void OnResize(EventArgs e) { base.OnResize(e); LayoutTiles(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
            foreach (var group in Groups)
            {
                if (ShowGroupText && !string.IsNullOrEmpty(group.Text))
                    TextRenderer.DrawText(e.Graphics, group.Text, Font, new Point(group.Bounds.Left + 4, group.Bounds.Top), ForeColor);
                foreach (var item in group.Items)
                {
                    // Only the Normal appearance is painted; Hovered and Selected are ignored, so
                    // a tile does not change its look under the mouse as it does in DevExpress.
                    TilePainter.Paint(e.Graphics, item.Bounds, item.AppearanceItem.Normal, item.Elements, null, null, Font);
                    if (item.Checked)
                        using (var pen = new Pen(Color.Black, 3)) e.Graphics.DrawRectangle(pen, Rectangle.Inflate(item.Bounds, -1, -1));
                }
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var p = new Point(e.X - AutoScrollPosition.X, e.Y - AutoScrollPosition.Y);
            var item = Groups.SelectMany(g => g.Items).FirstOrDefault(i => i.Bounds.Contains(p));
            if (item != null) PerformItemClick(item);
        }

        public void PerformItemClick(TileItem item) { ItemClick?.Invoke(this, new TileItemEventArgs(item)); Invalidate(); }
    }

    /// <summary>Radio buttons for the groups of a tile control (its PageNavigationClient); choosing one shows that group.</summary>
    public class RadioGroup : FlowLayoutPanel
    {
        private TileControl client;

        public TileControl PageNavigationClient
        {
            get => client;
            set
            {
                client = value;
                Controls.Clear();
                if (client == null) return;
                foreach (var group in client.Groups)
                {
                    var g = group;
                    var radio = new RadioButton { Text = g.Text, AutoSize = true, Checked = Controls.Count == 0 };
                    radio.CheckedChanged += (s, e) => { if (radio.Checked) client.ShowGroup(g); };
                    Controls.Add(radio);
                }
            }
        }
    }

    /// <summary>Draws a tile: its background, then each element's image and text in its table cell.</summary>
    internal static class TilePainter
    {
        public static void Paint(Graphics g, Rectangle bounds, AppearanceObject appearance, IList<TileItemElement> elements,
            IList<TableColumnDefinition> columns, IList<TableRowDefinition> rows, Font font, Padding padding = default)
        {
            var backColor = appearance.BackColor.IsEmpty ? Color.FromArgb(0, 114, 198) : appearance.BackColor;
            using (var back = new SolidBrush(backColor))
                g.FillRectangle(back, bounds);
            var inner = new Rectangle(bounds.Left + padding.Left, bounds.Top + padding.Top, bounds.Width - padding.Horizontal, bounds.Height - padding.Vertical);
            var xs = Split(inner.Left, inner.Width, columns?.Select(c => c.Length.Value).ToList());
            var ys = Split(inner.Top, inner.Height, rows?.Select(r => r.Length.Value).ToList());
            var foreDefault = !appearance.ForeColor.IsEmpty ? appearance.ForeColor : backColor.GetBrightness() > 0.6f ? Color.Black : Color.White;
            foreach (var element in elements)
            {
                int c = Math.Min(element.ColumnIndex, xs.Count - 2), r = Math.Min(element.RowIndex, ys.Count - 2);
                int c2 = Math.Min(c + Math.Max(1, element.ColumnSpan), xs.Count - 1), r2 = Math.Min(r + Math.Max(1, element.RowSpan), ys.Count - 1);
                var cell = Rectangle.FromLTRB(xs[c], ys[r], xs[c2], ys[r2]);
                if (!element.Appearance.Normal.BackColor.IsEmpty)
                    using (var cellBack = new SolidBrush(element.Appearance.Normal.BackColor)) g.FillRectangle(cellBack, cell);
                // Only Image is drawn; an element's SvgImage is ignored, unlike DevExpress, which
                // draws it.
                var image = element.Image ?? element.ImageOptions.Image;
                if (element.ImageVisible && image != null)
                {
                    var size = element.ImageOptions.ImageSize.IsEmpty ? Fit(image.Size, cell.Size) : element.ImageOptions.ImageSize;
                    // Stretch is the only scale mode honoured. In every other mode, Default
                    // included, an empty ImageSize shrinks a larger image to fit the cell in
                    // proportion and keeps a smaller one at its own size, unlike DevExpress, where
                    // ZoomInside, ZoomOutside and the other modes scale differently.
                    if (element.ImageOptions.ImageScaleMode == TileItemImageScaleMode.Stretch) size = cell.Size;
                    var place = element.ImageOptions.ImageAlignment == TileItemContentAlignment.Default
                        ? new Rectangle(new Point(cell.Left + element.ImageOptions.ImageLocation.X, cell.Top + element.ImageOptions.ImageLocation.Y), size)
                        : Align(cell, size, element.ImageOptions.ImageAlignment);
                    g.DrawImage(image, place);
                }
                if (element.TextVisible && !string.IsNullOrEmpty(element.Text))
                {
                    var textCell = new Rectangle(cell.Left + element.TextLocation.X, cell.Top + element.TextLocation.Y, cell.Width - element.TextLocation.X, cell.Height - element.TextLocation.Y);
                    var look = element.Appearance.Normal;
                    TextRenderer.DrawText(g, element.Text, look.Font ?? appearance.Font ?? font, textCell,
                        look.ForeColor.IsEmpty ? foreDefault : look.ForeColor, Flags(element.TextAlignment));
                }
            }
        }

        private static List<int> Split(int start, int length, List<double> weights)
        {
            if (weights == null || weights.Count == 0) weights = new List<double> { 1 };
            double total = weights.Sum(w => Math.Max(0, w));
            var result = new List<int> { start };
            double pos = start;
            foreach (var w in weights) { pos += total > 0 ? length * Math.Max(0, w) / total : length / weights.Count; result.Add((int)pos); }
            return result;
        }

        private static Size Fit(Size image, Size cell)
        {
            if (image.Width <= cell.Width && image.Height <= cell.Height) return image;
            double f = Math.Min((double)cell.Width / image.Width, (double)cell.Height / image.Height);
            return new Size((int)(image.Width * f), (int)(image.Height * f));
        }

        private static Rectangle Align(Rectangle cell, Size size, TileItemContentAlignment alignment)
        {
            string name = alignment.ToString();
            int x = name.EndsWith("Left") ? cell.Left : name.EndsWith("Right") ? cell.Right - size.Width : cell.Left + (cell.Width - size.Width) / 2;
            int y = name.StartsWith("Top") ? cell.Top : name.StartsWith("Bottom") ? cell.Bottom - size.Height : cell.Top + (cell.Height - size.Height) / 2;
            return new Rectangle(new Point(x, y), size);
        }

        private static TextFormatFlags Flags(TileItemContentAlignment alignment)
        {
            string name = alignment == TileItemContentAlignment.Default ? "TopLeft" : alignment.ToString();
            var flags = TextFormatFlags.WordBreak | TextFormatFlags.EndEllipsis;
            flags |= name.EndsWith("Center") ? TextFormatFlags.HorizontalCenter : name.EndsWith("Right") ? TextFormatFlags.Right : TextFormatFlags.Left;
            flags |= name.StartsWith("Middle") ? TextFormatFlags.VerticalCenter : name.StartsWith("Bottom") ? TextFormatFlags.Bottom : TextFormatFlags.Top;
            return flags;
        }
    }
}
