// Stand-in for the FarPoint Spread grid, which is not served: styles, borders, cell types and the
// enums that the suite's callers use. Own code written from those callers.
using System;
using System.Drawing;

namespace FarPoint.Win
{
    public enum ComplexBorderSideStyle { None = 0, Dotted = 1, Dashed = 2, ThinLine = 11, MediumLine = 12, ThickLine = 13 }

    public class ComplexBorderSide
    {
        public ComplexBorderSide(ComplexBorderSideStyle style) { Style = style; Color = Color.Black; }
        public ComplexBorderSideStyle Style { get; set; }
        public Color Color { get; set; }

        internal void Draw(Graphics g, int x1, int y1, int x2, int y2, float zoom)
        {
            if (Style == ComplexBorderSideStyle.None) return;
            float width = Style == ComplexBorderSideStyle.ThickLine ? 3 : Style == ComplexBorderSideStyle.MediumLine ? 2 : 1;
            using (var pen = new Pen(Color, width * zoom))
            {
                if (Style == ComplexBorderSideStyle.Dotted) pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                if (Style == ComplexBorderSideStyle.Dashed) pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                g.DrawLine(pen, x1, y1, x2, y2);
            }
        }
    }

    /// <summary>A border of four sides, given left, top, right, bottom.</summary>
    public class ComplexBorder
    {
        public ComplexBorder(ComplexBorderSide left, ComplexBorderSide top, ComplexBorderSide right, ComplexBorderSide bottom)
        { Left = left; Top = top; Right = right; Bottom = bottom; }
        public ComplexBorderSide Left { get; }
        public ComplexBorderSide Top { get; }
        public ComplexBorderSide Right { get; }
        public ComplexBorderSide Bottom { get; }

        internal void Draw(Graphics g, Rectangle r, float zoom)
        {
            Left?.Draw(g, r.Left, r.Top, r.Left, r.Bottom - 1, zoom);
            Top?.Draw(g, r.Left, r.Top, r.Right - 1, r.Top, zoom);
            Right?.Draw(g, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1, zoom);
            Bottom?.Draw(g, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1, zoom);
        }
    }
}

namespace FarPoint.Win.Spread
{
    using FarPoint.Win.Spread.CellType;

    public enum CellHorizontalAlignment { General, Left, Center, Right }
    public enum CellVerticalAlignment { General, Top, Center, Bottom }
    public enum CursorType { Normal, ColumnHeader, RowHeader, Corner, ColumnResize, RowResize, LockedCell, Grayarea }
    public enum VerticalPosition { Nearest, Top, Center, Bottom }
    public enum ScrollBarPolicy { AsNeeded, Always, Never }
    public enum OperationMode { Normal, ReadOnly, RowMode, SingleSelect, MultiSelect, ExtendedSelect }

    /// <summary>What a cell type paints with: the resolved colors, font and alignment of a cell.</summary>
    public class Appearance
    {
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public CellHorizontalAlignment HorizontalAlignment { get; set; }
        public CellVerticalAlignment VerticalAlignment { get; set; }
    }

    /// <summary>The style of an area such as the sheet default or the sheet corner.</summary>
    public class StyleInfo
    {
        public Font Font { get; set; }
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public CellHorizontalAlignment HorizontalAlignment { get; set; }
        public CellVerticalAlignment VerticalAlignment { get; set; }
        public Color NoteIndicatorColor { get; set; }
        public ICellType CellType { get; set; }
        public IRenderer Renderer { get; set; }
    }

    /// <summary>A style kept by name in FpSpread.NamedStyles.</summary>
    public class NamedStyle : StyleInfo
    {
        public NamedStyle(string name) { Name = name; }
        public string Name { get; set; }
    }
}

namespace FarPoint.Win.Spread.Model
{
    public enum ReferenceStyle { A1, R1C1 }
    public enum SelectionPolicy { Single, Range, MultiRange }
    public enum SelectionUnit { Cell, Row, Column }
}

namespace FarPoint.Win.Spread.CellType
{
    using System.Globalization;
    using System.Windows.Forms;
    using Appearance = FarPoint.Win.Spread.Appearance;

    public interface ICellType { object Parse(string text); }
    public interface IRenderer
    {
        void PaintCell(Graphics g, Rectangle r, Appearance appearance, object value, bool isSelected, bool isLocked, float zoomFactor);
    }

    /// <summary>Shows any value as text; what is typed in becomes a number or a date where it reads as one.</summary>
    public class GeneralCellType : ICellType, IRenderer
    {
        public virtual void PaintCell(Graphics g, Rectangle r, Appearance appearance, object value, bool isSelected, bool isLocked, float zoomFactor)
        {
            // A selected cell is filled with the system highlight color instead of its own back
            // color. Spread paints selections with the sheet's selection colors.
            var back = isSelected ? SystemColors.Highlight : appearance.BackColor;
            if (back.A > 0) using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
            var text = FormatValue(value);
            if (text.Length == 0) return;
            var h = appearance.HorizontalAlignment;
            if (h == CellHorizontalAlignment.General) h = IsNumber(value) ? CellHorizontalAlignment.Right : CellHorizontalAlignment.Left;
            var flags = TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix |
                (h == CellHorizontalAlignment.Right ? TextFormatFlags.Right : h == CellHorizontalAlignment.Center ? TextFormatFlags.HorizontalCenter : TextFormatFlags.Left) |
                (appearance.VerticalAlignment == CellVerticalAlignment.Top ? TextFormatFlags.Top :
                 appearance.VerticalAlignment == CellVerticalAlignment.Bottom ? TextFormatFlags.Bottom : TextFormatFlags.VerticalCenter);
            var font = appearance.Font ?? Control.DefaultFont;
            if (zoomFactor != 1f) font = new Font(font.FontFamily, font.Size * zoomFactor, font.Style);
            TextRenderer.DrawText(g, text, font, Rectangle.Inflate(r, -2, 0), isSelected ? SystemColors.HighlightText : appearance.ForeColor, flags);
        }

        public virtual object Parse(string text)
        {
            if (string.IsNullOrEmpty(text)) return null;
            if (double.TryParse(text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out var d)) return d;
            if (DateTime.TryParse(text, out var t)) return t;
            return text;
        }

        internal static bool IsNumber(object v) => v is double || v is int || v is decimal || v is float || v is long || v is short || v is byte;
        internal static string FormatValue(object v) => v == null ? string.Empty : Convert.ToString(v, CultureInfo.CurrentCulture);
    }

    /// <summary>Keeps what is typed in as text.</summary>
    public class TextCellType : GeneralCellType
    {
        public override object Parse(string text) => string.IsNullOrEmpty(text) ? null : text;
    }
}
