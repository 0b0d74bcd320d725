// Stand-in for the DevExpress WinForms controls (not served): the editors (label, picture, button,
// text and button edit, check edit, toggle switch, group and panel controls), their repository
// items and enums, built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }
    public enum ImageLocation { Default, TopCenter, TopLeft, TopRight, MiddleCenter, MiddleLeft, MiddleRight, BottomCenter, BottomLeft, BottomRight, BeforeText, AfterText, AboveText, BelowText }

    internal static class EditorImages
    {
        /// <summary>An image from an editor value: an Image as it is, bytes as the picture they hold.</summary>
        public static Image ToImage(object value)
        {
            if (value is Image image) return image;
            if (value is byte[] bytes && bytes.Length > 0)
            {
                try { return Image.FromStream(new MemoryStream(bytes)); }
                catch (ArgumentException) { return null; }
            }
            return null;
        }

        public static ContentAlignment ToAlignment(ImageAlignToText align)
        {
            // Only the right-side values and TopCenter are told apart here; every other value,
            // bottom or top ones included, gives MiddleLeft, whereas DevExpress places the image
            // at each position.
            switch (align)
            {
                case ImageAlignToText.RightTop:
                case ImageAlignToText.RightCenter:
                case ImageAlignToText.RightBottom: return ContentAlignment.MiddleRight;
                case ImageAlignToText.TopCenter: return ContentAlignment.TopCenter;
                default: return ContentAlignment.MiddleLeft;
            }
        }
    }

    public class ImageOptions
    {
        public Image Image { get; set; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }
        public ImageLocation Location { get; set; }
        public ImageAlignToText ImageToTextAlignment { get; set; }
    }

    /// <summary>A label; Appearance and ImageOptions are applied when its handle is made.</summary>
    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public ImageAlignToText ImageAlignToText { get; set; }
        public LabelAutoSizeMode AutoSizeMode { get; set; }
        public string ToolTip { get => toolTip.GetToolTip(this); set => toolTip.SetToolTip(this, value); }
        private readonly ToolTip toolTip = new ToolTip();

        protected override void OnHandleCreated(EventArgs e)
        {
            Appearance.ApplyTo(this);
            // Vertical only turns AutoSize off in this stub, while DevExpress wraps the text and
            // grows the label's height.
            if (AutoSizeMode == LabelAutoSizeMode.None || AutoSizeMode == LabelAutoSizeMode.Vertical) AutoSize = false;
            if (ImageOptions.Image != null)
            {
                Image = ImageOptions.Image;
                ImageAlign = EditorImages.ToAlignment(ImageAlignToText);
                TextAlign = ImageAlignToText == ImageAlignToText.LeftCenter ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
                if (AutoSize) { AutoSize = false; Width += ImageOptions.Image.Width + 4; }
            }
            if (Appearance.TextOptions.HAlignment == HorzAlignment.Center) TextAlign = ContentAlignment.MiddleCenter;
            base.OnHandleCreated(e);
        }
    }

    public abstract class BaseEditProperties { }

    /// <summary>A picture box showing its EditValue (an image or the bytes of one).</summary>
    public class PictureEdit : PictureBox
    {
        private object editValue;
        private readonly ToolTip toolTip = new ToolTip();

        public PictureEdit() { Properties = new RepositoryItemPictureEdit { OwnerEdit = this }; SizeMode = PictureBoxSizeMode.Zoom; }
        public RepositoryItemPictureEdit Properties { get; }
        public object EditValue { get => editValue; set { editValue = value; Image = EditorImages.ToImage(value); } }
        public string ToolTip { get => toolTip.GetToolTip(this); set => toolTip.SetToolTip(this, value); }

        internal void ApplyProperties()
        {
            // StretchHorizontal, StretchVertical and Squeeze fall through to Zoom here, whereas
            // DevExpress sizes the picture differently for each of them.
            SizeMode = Properties.SizeMode == PictureSizeMode.Stretch ? PictureBoxSizeMode.StretchImage
                : Properties.SizeMode == PictureSizeMode.Clip ? PictureBoxSizeMode.Normal : PictureBoxSizeMode.Zoom;
            Properties.Appearance.ApplyTo(this);
        }

        protected override void OnHandleCreated(EventArgs e) { ApplyProperties(); base.OnHandleCreated(e); }
    }

    /// <summary>A push button with an optional image beside its text.</summary>
    public class SimpleButton : Button
    {
        private readonly ToolTip toolTip = new ToolTip();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public PaintStyles PaintStyle { get; set; }
        public BorderStyles ButtonStyle { get; set; }
        public DefaultBoolean ShowFocusRectangle { get; set; }
        public bool AllowFocus { get; set; } = true;
        public string ToolTip { get => toolTip.GetToolTip(this); set => toolTip.SetToolTip(this, value); }

        protected override void OnHandleCreated(EventArgs e)
        {
            Appearance.ApplyTo(this);
            if (ImageOptions.Image != null)
            {
                Image = ImageOptions.Image;
                if (string.IsNullOrEmpty(Text) || ImageOptions.Location == ImageLocation.MiddleCenter) ImageAlign = ContentAlignment.MiddleCenter;
                else { ImageAlign = ContentAlignment.MiddleLeft; TextImageRelation = TextImageRelation.ImageBeforeText; }
            }
            if (PaintStyle == PaintStyles.Light || ButtonStyle == BorderStyles.NoBorder) { FlatStyle = FlatStyle.Flat; FlatAppearance.BorderSize = 0; }
            base.OnHandleCreated(e);
        }
    }

    public class SimpleButtonImageOptions : ImageOptions { }

    /// <summary>A one-line text editor; EditValue is its text. Buttons (in ButtonEdit) sit on its right.</summary>
    public class TextEdit : Panel
    {
        internal readonly TextBox Box = new TextBox { Dock = DockStyle.Fill, BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle };
        private readonly ToolTip toolTip = new ToolTip();

        public TextEdit() : this(new RepositoryItemTextEdit()) { }

        internal TextEdit(RepositoryItemTextEdit properties)
        {
            PropertiesBase = properties;
            properties.OwnerEdit = this;
            Height = 20;
            Controls.Add(Box);
            Box.TextChanged += (s, e) => OnTextChanged(e);
            Box.Click += (s, e) => OnClick(e);
            Box.KeyDown += (s, e) => OnKeyDown(e);
        }

        internal RepositoryItemTextEdit PropertiesBase { get; }
        public RepositoryItemTextEdit Properties => PropertiesBase;

        [Bindable(true)]
        public override string Text { get => Box.Text; set => Box.Text = value ?? string.Empty; }
        /// <summary>
        /// The getter here always returns the box's text as a string, while a DevExpress TextEdit
        /// hands back the value that was set.
        /// </summary>
        public object EditValue { get => Box.Text; set => Box.Text = Convert.ToString(value); }
        public string ToolTip { get => toolTip.GetToolTip(Box); set => toolTip.SetToolTip(Box, value); }

        internal void ApplyProperties()
        {
            Box.ReadOnly = PropertiesBase.ReadOnly;
            Box.PasswordChar = PropertiesBase.PasswordChar;
            // A MaxLength of 0 gives 32767, the TextBox default, whereas DevExpress treats 0 as no
            // limit.
            Box.MaxLength = PropertiesBase.MaxLength > 0 ? PropertiesBase.MaxLength : 32767;
            PropertiesBase.Appearance.ApplyTo(Box);
        }
    }

    /// <summary>A text editor with buttons at its right; a click on one raises ButtonClick.</summary>
    public class ButtonEdit : TextEdit
    {
        /// <summary>
        /// The stub starts with no buttons, unlike DevExpress, whose ButtonEdit shows one ellipsis
        /// button by default.
        /// </summary>
        public ButtonEdit() : base(new RepositoryItemButtonEdit()) { Properties.Buttons.Owner = this; }
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)PropertiesBase;
        public event ButtonPressedEventHandler ButtonClick;

        internal void AddButton(EditorButton button)
        {
            var cmd = new Button { Dock = DockStyle.Right, Width = 24, Text = button.Kind == ButtonPredefines.Ellipsis ? "…" : button.Caption, Image = button.ImageOptions.Image };
            cmd.Click += (s, e) => ButtonClick?.Invoke(this, new ButtonPressedEventArgs(button));
            Controls.Add(cmd);
            Box.BringToFront();
        }

        public void PerformClick(EditorButton button) => ButtonClick?.Invoke(this, new ButtonPressedEventArgs(button));
    }

    /// <summary>A check box; with the custom style it shows ImageChecked or ImageUnchecked.</summary>
    public class CheckEdit : CheckBox
    {
        public CheckEdit() { Properties = new RepositoryItemCheckEdit { OwnerEdit = this }; }
        public RepositoryItemCheckEdit Properties { get; }
        public object EditValue { get => Checked; set => Checked = value is bool b && b; }

        internal void ApplyProperties()
        {
            Text = Properties.Caption;
            AutoCheck = !Properties.ReadOnly;
            Properties.Appearance.ApplyTo(this);
            ShowStateImage();
        }

        private void ShowStateImage()
        {
            if (Properties.CheckBoxOptions.Style != CheckBoxStyle.Custom) return;
            Image = Checked ? Properties.ImageOptions.ImageChecked : Properties.ImageOptions.ImageUnchecked;
            ImageAlign = ContentAlignment.MiddleLeft;
            TextImageRelation = TextImageRelation.ImageBeforeText;
            Appearance = System.Windows.Forms.Appearance.Button;
            FlatStyle = FlatStyle.Flat;
            FlatAppearance.BorderSize = 0;
        }

        protected override void OnCheckedChanged(EventArgs e) { ShowStateImage(); base.OnCheckedChanged(e); }
        protected override void OnHandleCreated(EventArgs e) { ApplyProperties(); base.OnHandleCreated(e); }
    }

    /// <summary>An on/off switch: a check box whose text is OnText or OffText.</summary>
    public class ToggleSwitch : CheckBox
    {
        public ToggleSwitch() { Properties = new RepositoryItemToggleSwitch(); Appearance = System.Windows.Forms.Appearance.Button; }
        public RepositoryItemToggleSwitch Properties { get; }
        public bool IsOn { get => Checked; set => Checked = value; }
        public object EditValue { get => Checked; set => Checked = value is bool b && b; }
        protected override void OnCheckedChanged(EventArgs e) { Text = Checked ? Properties.OnText : Properties.OffText; base.OnCheckedChanged(e); }
        protected override void OnHandleCreated(EventArgs e) { Text = Checked ? Properties.OnText : Properties.OffText; base.OnHandleCreated(e); }
    }

    /// <summary>A group box with a caption appearance.</summary>
    public class GroupControl : GroupBox, ISupportInitialize
    {
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public void BeginInit() { }
        public void EndInit() { }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        protected override void OnHandleCreated(EventArgs e) { Appearance.ApplyTo(this); if (AppearanceCaption.Font != null) Font = AppearanceCaption.Font; base.OnHandleCreated(e); }
    }

    /// <summary>A panel whose border is given by a BorderStyles value.</summary>
    public class PanelControl : Panel, ISupportInitialize
    {
        private BorderStyles borderStyle;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public new BorderStyles BorderStyle
        {
            get => borderStyle;
            set { borderStyle = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }
        public void BeginInit() { }
        public void EndInit() { }
        protected override void OnHandleCreated(EventArgs e) { Appearance.ApplyTo(this); base.OnHandleCreated(e); }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum CameraMenuItemVisibility { Auto, Always, Never }
    public enum PictureSizeMode { Clip, Stretch, Zoom, StretchHorizontal, StretchVertical, Squeeze }
    public enum ButtonPredefines { Glyph, Ellipsis, Down, Up, Left, Right, Close, OK, Delete, Search, Clear }
    public enum PaintStyles { Default, Light }
    public enum CheckBoxStyle { Default, CheckBox, Radio, Custom, SvgCheckBox1, SvgToggle1 }

    public class EditorButtonImageOptions
    {
        public Image Image { get; set; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
    }

    public class EditorButton
    {
        public EditorButton() { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }

        /// <summary>
        /// Only kind, caption, image options and tag are kept; the other arguments, such as width,
        /// enabled, visible, isLeft, shortcut, appearances and tooltip, are ignored, although
        /// DevExpress applies them.
        /// </summary>
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft,
            EditorButtonImageOptions imageOptions, KeyShortcut shortcut, SerializableAppearanceObject appearance,
            SerializableAppearanceObject appearanceHovered, SerializableAppearanceObject appearancePressed,
            SerializableAppearanceObject appearanceDisabled, string toolTip, object tag, object superTip, ToolTipAnchor toolTipAnchor)
        {
            Kind = kind;
            Caption = caption;
            ImageOptions = imageOptions ?? new EditorButtonImageOptions();
            Tag = tag;
        }

        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; }
        public object Tag { get; set; }
        public EditorButtonImageOptions ImageOptions { get; } = new EditorButtonImageOptions();
    }

    public class EditorButtonCollection : List<EditorButton>
    {
        internal ButtonEdit Owner;
        public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) Add(b); }
        public new void Add(EditorButton button) { base.Add(button); Owner?.AddButton(button); }
    }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }

    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    public class CheckBoxOptions { public CheckBoxStyle Style { get; set; } }

    public class CheckEditImageOptions
    {
        public Image ImageChecked { get; set; }
        public Image ImageUnchecked { get; set; }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>The settings of an editor, shared by a standalone editor or a grid column.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool ReadOnly { get; set; }
        public bool AllowFocused { get; set; } = true;
        public string NullText { get; set; }
        public void BeginInit() { }
        public virtual void EndInit() { }
    }

    public class RepositoryItemCollection : List<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) => base.AddRange(items);
    }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        internal PictureEdit OwnerEdit;
        public PictureSizeMode SizeMode { get; set; }
        public BorderStyles BorderStyle { get; set; }
        public CameraMenuItemVisibility ShowCameraMenuItem { get; set; }
        public override void EndInit() => OwnerEdit?.ApplyProperties();
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        internal TextEdit OwnerEdit;
        public char PasswordChar { get; set; }
        public int MaxLength { get; set; }
        public override void EndInit() => OwnerEdit?.ApplyProperties();
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        internal CheckEdit OwnerEdit;
        public string Caption { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }
        public CheckBoxOptions CheckBoxOptions { get; } = new CheckBoxOptions();
        public CheckEditImageOptions ImageOptions { get; } = new CheckEditImageOptions();
        public override void EndInit() => OwnerEdit?.ApplyProperties();
    }

    public class RepositoryItemToggleSwitch : RepositoryItem
    {
        public string OnText { get; set; } = "On";
        public string OffText { get; set; } = "Off";
    }

    /// <summary>In a grid column: shows a number from 0 to 100 as a percentage.</summary>
    public class RepositoryItemProgressBar : RepositoryItem
    {
        public bool ShowTitle { get; set; }
    }
}

namespace DevExpress.XtraEditors.TableLayout
{
    public enum TableDefinitionLengthType { Pixel, Star, Auto }

    public class TableDefinitionLength
    {
        public double Value { get; set; } = 1;
        public TableDefinitionLengthType Type { get; set; } = TableDefinitionLengthType.Pixel;
    }

    public class TableColumnDefinition { public TableDefinitionLength Length { get; } = new TableDefinitionLength(); }
    public class TableRowDefinition { public TableDefinitionLength Length { get; } = new TableDefinitionLength(); }
}
