// Stand-in for the Infragistics WinForms controls, which are not served: the appearance object
// and the enums that the suite's forms set. Own code written from those forms.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum HAlign { Default, Left, Center, Right }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum UIElementBorderStyle { Default, None, Solid, Inset, Raised }
    public enum GradientStyle { Default = 0, None = 1, Vertical = 2, Horizontal = 3, VerticalBump = 14 }

    public class FontData
    {
        public float SizeInPoints { get; set; }
        public string BoldAsString { get; set; }
        public string ItalicAsString { get; set; }
        public string UnderlineAsString { get; set; }
        public string StrikeoutAsString { get; set; }

        /// <summary>The base font with the size and the styles set here; unset ones stay as they are.</summary>
        internal Font Apply(Font font)
        {
            var style = font.Style;
            style = Flag(style, FontStyle.Bold, BoldAsString); style = Flag(style, FontStyle.Italic, ItalicAsString);
            style = Flag(style, FontStyle.Underline, UnderlineAsString); style = Flag(style, FontStyle.Strikeout, StrikeoutAsString);
            float size = SizeInPoints > 0 ? SizeInPoints : font.SizeInPoints;
            return style == font.Style && size == font.SizeInPoints ? font : new Font(font.FontFamily, size, style);
        }

        private static FontStyle Flag(FontStyle style, FontStyle flag, string value) =>
            value == "True" ? style | flag : value == "False" ? style & ~flag : style;
    }

    /// <summary>Colors, font, image, cursor and alignments that a control takes over when it is given this appearance.</summary>
    public class Appearance
    {
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        /// <summary>The second color of a gradient; WinForms controls show BackColor alone.</summary>
        public Color BackColor2 { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public Cursor Cursor { get; set; }
        public FontData FontData { get; } = new FontData();
        public object Image { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public string TextHAlignAsString { get; set; }
        public string TextVAlignAsString { get; set; }

        internal void ApplyTo(Control control)
        {
            if (!BackColor.IsEmpty) control.BackColor = BackColor;
            if (!ForeColor.IsEmpty) control.ForeColor = ForeColor;
            if (Cursor != null) control.Cursor = Cursor;
            control.Font = FontData.Apply(control.Font);
            var text = Align(TextHAlignAsString == "Center" ? HAlign.Center : TextHAlignAsString == "Right" ? HAlign.Right : TextHAlignAsString == "Left" ? HAlign.Left : HAlign.Default,
                             TextVAlignAsString == "Middle" ? VAlign.Middle : TextVAlignAsString == "Bottom" ? VAlign.Bottom : TextVAlignAsString == "Top" ? VAlign.Top : VAlign.Default);
            // Only an Image object is taken as the image, so an image-list index or key, which
            // Infragistics appearances also accept, shows nothing here. Text alignment and the
            // image reach labels and buttons only, and picture boxes get just the image. Other
            // controls get the colors, cursor and font alone.
            var image = Image as Image;
            switch (control)
            {
                case Label l: if (text.HasValue) l.TextAlign = text.Value; if (image != null) { l.Image = image; l.ImageAlign = Align(ImageHAlign, ImageVAlign) ?? ContentAlignment.MiddleLeft; } break;
                case ButtonBase b: if (text.HasValue) b.TextAlign = text.Value; if (image != null) { b.Image = image; b.ImageAlign = Align(ImageHAlign, ImageVAlign) ?? ContentAlignment.MiddleLeft; } break;
                case PictureBox p: if (image != null) p.Image = image; break;
            }
        }

        private static ContentAlignment? Align(HAlign h, VAlign v)
        {
            if (h == HAlign.Default && v == VAlign.Default) return null;
            int row = v == VAlign.Top ? 0 : v == VAlign.Bottom ? 2 : 1, column = h == HAlign.Center ? 1 : h == HAlign.Right ? 2 : 0;
            return (ContentAlignment)(1 << (row * 4 + column));
        }
    }
}
