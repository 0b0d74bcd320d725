// Stand-in for the DevExpress WinForms controls (not served): appearance objects, flyout panel,
// badges, menus, behaviours, SVG images and the object converter, built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum ColumnSortOrder { None, Ascending, Descending }
}

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum ToolTipAnchor { Default, Object, Cursor }
    public enum SvgImageColorizationMode { Default, None, Full, CommonPalette }

    public class KeyShortcut
    {
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; }
    }

    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseFont { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseImage { get; set; }
    }

    public class TextOptions
    {
        public WordWrap WordWrap { get; set; }
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
    }

    /// <summary>Colours and font of a control part; an unset value (empty colour, null font) means the default.</summary>
    public class AppearanceObject
    {
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();

        /// <summary>Sets the colours and font that are set here on a WinForms control.</summary>
        public void ApplyTo(Control control)
        {
            if (!BackColor.IsEmpty) control.BackColor = BackColor;
            if (!ForeColor.IsEmpty) control.ForeColor = ForeColor;
            if (Font != null) control.Font = Font;
        }
    }

    public class SerializableAppearanceObject : AppearanceObject { }

    /// <summary>A panel that pops up under its owner control (ShowBeakForm) and hides on an outer click.</summary>
    public class FlyoutPanel : Panel, ISupportInitialize
    {
        public FlyoutPanel() { Visible = false; BorderStyle = BorderStyle.FixedSingle; }

        public Control OwnerControl { get; set; }
        public FlyoutPanelOptions Options { get; } = new FlyoutPanelOptions();

        public void ShowBeakForm()
        {
            // The stub places the panel inside the owner's parent, with its right edge under the
            // owner's bottom-right corner, and ignores Options.AnchorType. DevExpress instead
            // opens the flyout in its own popup window with a beak, placed by the anchor type.
            // With no owner or no parent, the stub shows the panel wherever it already is.
            if (OwnerControl != null && Parent != null)
            {
                var ownerBottom = Parent.PointToClient(OwnerControl.PointToScreen(new Point(OwnerControl.Width, OwnerControl.Height)));
                Location = new Point(Math.Max(0, ownerBottom.X - Width), ownerBottom.Y);
            }
            Visible = true;
            BringToFront();
            var form = FindForm();
            if (Options.CloseOnOuterClick && form != null)
            {
                form.MouseDown -= Form_MouseDown;
                form.MouseDown += Form_MouseDown;
                // Only the form and the panel's sibling controls get the handler. A click inside a
                // control nested deeper therefore does not hide the panel here, unlike DevExpress,
                // which closes on any click outside the flyout.
                foreach (Control c in Parent.Controls)
                {
                    if (c != this && c != OwnerControl) { c.MouseDown -= Form_MouseDown; c.MouseDown += Form_MouseDown; }
                }
            }
        }

        public void HideBeakForm() => Visible = false;

        private void Form_MouseDown(object sender, MouseEventArgs e) => HideBeakForm();

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class FlyoutPanelOptions
    {
        public Win.PopupToolWindowAnchor AnchorType { get; set; }
        public bool CloseOnOuterClick { get; set; }
    }

    public class FlyoutPanelControl : Panel, ISupportInitialize
    {
        public FlyoutPanel FlyoutPanel { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.Utils.Win
{
    public enum PopupToolWindowAnchor { Default, Left, Top, Right, Bottom, Center, Manual, TopLeft, TopRight }
}

namespace DevExpress.Utils.Svg
{
    /// <summary>An SVG image kept as its text; it is not rendered, controls show their raster image instead.</summary>
    [Serializable, TypeConverter(typeof(SvgImageConverter))]
    public class SvgImage
    {
        public SvgImage(string svgText) { SvgText = svgText; }
        public string SvgText { get; }
    }

    /// <summary>Reads an SvgImage from its SVG text, as resource files hold it.</summary>
    public class SvgImageConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) =>
            sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value) =>
            value is string text ? new SvgImage(text) : base.ConvertFrom(context, culture, value);
    }
}

namespace DevExpress.Utils.Menu
{
    /// <summary>A context menu entry; the grid turns it into a ToolStripMenuItem.</summary>
    public class DXMenuItem
    {
        public DXMenuItem(string caption, EventHandler click) { Caption = caption; Click += click; }
        public string Caption { get; set; }
        public object Tag { get; set; }
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }

    public class DXPopupMenu
    {
        public List<DXMenuItem> Items { get; } = new List<DXMenuItem>();
    }
}

namespace DevExpress.Utils.Behaviors
{
    /// <summary>Holds the behaviours attached to controls; none change how the stand-in controls work.</summary>
    public class BehaviorManager : Component, ISupportInitialize
    {
        public BehaviorManager() { }
        public BehaviorManager(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.Utils.VisualEffects
{
    /// <summary>Draws its badges over their target controls.</summary>
    public class AdornerUIManager : Component, ISupportInitialize
    {
        public AdornerUIManager() { }
        public AdornerUIManager(IContainer container) { container?.Add(this); }
        public ContainerControl Owner { get; set; }
        public AdornerElementCollection Elements { get; } = new AdornerElementCollection();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class AdornerElementCollection : List<Badge>
    {
        public new void Add(Badge badge) { base.Add(badge); badge.Update(); }
    }

    public class BadgeProperties
    {
        internal Badge Owner;
        private string text;
        public ContentAlignment Location { get; set; } = ContentAlignment.TopRight;
        public string Text { get => text; set { text = value; Owner?.Update(); } }
    }

    /// <summary>A small round label with a text, set over a corner of its target control.</summary>
    public class Badge
    {
        private readonly Label label = new Label { AutoSize = false, Size = new Size(18, 18), BackColor = Color.Red, ForeColor = Color.White, TextAlign = ContentAlignment.MiddleCenter, Font = new Font("Tahoma", 7F, FontStyle.Bold) };
        private Control target;
        private bool visible = true;

        public Badge() { Properties.Owner = this; }
        public BadgeProperties Properties { get; } = new BadgeProperties();
        public Control TargetElement { get => target; set { target = value; Update(); } }
        public bool Visible { get => visible; set { visible = value; Update(); } }
        public string Text => label.Text;
        internal bool IsShown => label.Visible && label.Parent != null;

        internal void Update()
        {
            label.Text = Properties.Text;
            if (target?.Parent == null) return;
            // DevExpress paints badges on a separate layer above the controls, but the stub adds a
            // real Label to the target's parent. The badge then takes part in that parent's
            // control list and z-order. While the target has no parent, only the badge's text is
            // updated.
            if (label.Parent != target.Parent) target.Parent.Controls.Add(label);
            int x = (Properties.Location == ContentAlignment.TopLeft || Properties.Location == ContentAlignment.BottomLeft) ? target.Left - 6 : target.Right - 12;
            int y = (Properties.Location == ContentAlignment.BottomLeft || Properties.Location == ContentAlignment.BottomRight) ? target.Bottom - 12 : target.Top - 6;
            label.Location = new Point(Math.Max(0, x), Math.Max(0, y));
            label.Visible = visible && !string.IsNullOrEmpty(Properties.Text);
            label.BringToFront();
        }
    }
}

namespace DevExpress.Utils.Serializing.Helpers
{
    public interface IOneTypeObjectConverter
    {
        Type Type { get; }
        string ToString(object obj);
        object FromString(string str);
    }

    /// <summary>Turns values of registered types into text and back when documents are saved and loaded.</summary>
    public class ObjectConverter
    {
        public static ObjectConverter Instance { get; } = new ObjectConverter();
        private readonly Dictionary<Type, IOneTypeObjectConverter> converters = new Dictionary<Type, IOneTypeObjectConverter>();

        public void RegisterConverter(IOneTypeObjectConverter converter) => converters[converter.Type] = converter;

        public bool CanConvert(Type type) => converters.ContainsKey(type);

        public string ConvertToString(object obj) =>
            obj == null ? null : converters.TryGetValue(obj.GetType(), out var c) ? c.ToString(obj) : Convert.ToString(obj);

        /// <summary>Reads a value stored as "type name|text" with the converter registered for that type.</summary>
        public object ConvertFromString(Type type, string text) =>
            converters.TryGetValue(type, out var c) ? c.FromString(text) : text;

        public Type FindType(string typeName)
        {
            foreach (var type in converters.Keys)
                if (type.FullName == typeName || type.Name == typeName) return type;
            return null;
        }
    }
}
