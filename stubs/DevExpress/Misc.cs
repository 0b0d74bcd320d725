// Stand-in for the DevExpress WinForms controls (not served): the overlay "wait" form, the
// progress panel and a read-only diagram control, built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Utils;
using DevExpress.Utils.Serializing.Helpers;

namespace DevExpress.XtraSplashScreen
{
    /// <summary>
    /// Imitates the DevExpress overlay wait form, progress panel and diagram control with plain
    /// WinForms controls. The overlay is an opaque panel with a label, added to the owner's
    /// controls. The progress panel is a marquee bar under two labels. The diagram control draws
    /// rectangles and straight connector lines read from a small XML format, and a click only
    /// selects a shape.
    /// </summary>
    public interface IOverlaySplashScreenHandle
    {
        void Close();
    }

    public class OverlayWindowOptions
    {
        public OverlayWindowOptions(bool? fadeIn = null, bool? fadeOut = null) { FadeIn = fadeIn; FadeOut = fadeOut; }
        public bool? FadeIn { get; }
        public bool? FadeOut { get; }
    }

    /// <summary>Covers a control with a "please wait" panel until the handle is closed.</summary>
    public static class SplashScreenManager
    {
        private sealed class OverlayHandle : IOverlaySplashScreenHandle
        {
            private readonly Control owner;
            private readonly Panel overlay;

            public OverlayHandle(Control owner)
            {
                this.owner = owner;
                overlay = new Panel { Dock = DockStyle.Fill, BackColor = Color.FromArgb(230, 230, 230) };
                overlay.Controls.Add(new Label { Text = "Bitte warten …", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
                OnUiThread(() => { owner.Controls.Add(overlay); overlay.BringToFront(); });
            }

            public bool IsShown => overlay.Parent != null;

            public void Close() => OnUiThread(() => { owner.Controls.Remove(overlay); overlay.Dispose(); });

            private void OnUiThread(Action action)
            {
                if (owner.IsHandleCreated && owner.InvokeRequired) owner.Invoke(action);
                else action();
            }
        }

        /// <summary>
        /// The options argument is ignored, so FadeIn and FadeOut have no effect here, unlike
        /// DevExpress, which fades the overlay in and out by these options; the overlay here is
        /// also an opaque panel with text, not a translucent layer with a wait indicator.
        /// </summary>
        public static IOverlaySplashScreenHandle ShowOverlayForm(Control owner, OverlayWindowOptions options = null) => new OverlayHandle(owner);

        public static void CloseOverlayForm(IOverlaySplashScreenHandle handle) => handle?.Close();
    }
}

namespace DevExpress.XtraWaitForm
{
    /// <summary>A caption over a running progress bar.</summary>
    public class ProgressPanel : Panel
    {
        private readonly Label caption = new Label { Dock = DockStyle.Top, Height = 18, Text = "Bitte warten" };
        private readonly Label description = new Label { Dock = DockStyle.Top, Height = 16, Text = "Laden …" };

        public ProgressPanel()
        {
            Controls.Add(new ProgressBar { Dock = DockStyle.Top, Style = ProgressBarStyle.Marquee, Height = 12 });
            Controls.Add(description);
            Controls.Add(caption);
        }

        public string Caption { get => caption.Text; set => caption.Text = value; }
        public string Description { get => description.Text; set => description.Text = value; }
        public bool ShowCaption { get => caption.Visible; set => caption.Visible = value; }
        public bool ShowDescription { get => description.Visible; set => description.Visible = value; }
        /// <summary>
        /// Appearance is never applied here, and AppearanceCaption and AppearanceDescription are
        /// applied only once in OnHandleCreated, so later changes to them do not show, unlike
        /// DevExpress, where appearance changes update the panel.
        /// </summary>
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDescription { get; } = new AppearanceObject();
        /// <summary>
        /// These two values are stored but never used for layout or the marquee bar, unlike
        /// DevExpress, where they set the wait animation's spacing and thickness.
        /// </summary>
        public int AnimationToTextDistance { get; set; }
        public int BarAnimationElementThickness { get; set; }

        protected override void OnHandleCreated(EventArgs e)
        {
            AppearanceCaption.ApplyTo(caption);
            AppearanceDescription.ApplyTo(description);
            base.OnHandleCreated(e);
        }
    }
}

namespace DevExpress.Diagram.Core
{
    public enum PropertiesPanelVisibility { Collapsed, Visible, Closed }

    public class StencilCollection : List<string>
    {
        public StencilCollection(IEnumerable<string> stencils) : base(stencils) { }
    }
}

namespace DevExpress.XtraDiagram
{
    public class DiagramOptionsBehavior
    {
        public Diagram.Core.StencilCollection SelectedStencils { get; set; }
        public bool ShowQuickShapes { get; set; }
    }

    public class DiagramOptionsProtection
    {
        /// <summary>
        /// None of these flags is checked, as the stub offers no editing, whereas in DevExpress
        /// they allow or block the matching user edits.
        /// </summary>
        public bool AllowAddRemoveItems { get; set; } = true;
        public bool AllowAttachDetachConnectors { get; set; } = true;
        public bool AllowChangeConnectorsRoute { get; set; } = true;
        public bool AllowChangeConnectorsType { get; set; } = true;
        public bool AllowChangeContainerHeaderPadding { get; set; } = true;
        public bool AllowChangeContainerHeaderVisibility { get; set; } = true;
        public bool AllowChangeContainerPadding { get; set; } = true;
        public bool AllowChangeContainerStyle { get; set; } = true;
        public bool AllowChangeGridVisibility { get; set; } = true;
        public bool AllowChangeImage { get; set; } = true;
        public bool AllowChangeImageStretchMode { get; set; } = true;
        public bool AllowChangeItemBackground { get; set; } = true;
        public bool AllowChangeItemStroke { get; set; } = true;
        public bool AllowChangeItemStyle { get; set; } = true;
        public bool AllowChangeItemZOrder { get; set; } = true;
        public bool AllowChangeLineJumpSettings { get; set; } = true;
        public bool AllowChangePageBreaksVisibility { get; set; } = true;
        public bool AllowChangePageParameters { get; set; } = true;
        public bool AllowChangeRulerVisibility { get; set; } = true;
        public bool AllowChangeShapesParameter { get; set; } = true;
        public bool AllowChangeTextFont { get; set; } = true;
        public bool AllowChangeTextForeground { get; set; } = true;
        public bool AllowChangeTextHorizontalAlignment { get; set; } = true;
        public bool AllowChangeTextVerticalAlignment { get; set; } = true;
        public bool AllowChangeTheme { get; set; } = true;
        public bool AllowCopyItems { get; set; } = true;
        public bool AllowEditItems { get; set; } = true;
        public bool AllowFlipImage { get; set; } = true;
        public bool AllowMoveItems { get; set; } = true;
        public bool AllowResizeItems { get; set; } = true;
        public bool AllowRotateItems { get; set; } = true;
        public bool AllowUndoRedo { get; set; } = true;
        public bool AllowZoom { get; set; } = true;
        public bool IsReadOnly { get; set; }
    }

    public class DiagramOptionsView
    {
        public System.Drawing.Printing.PaperKind PaperKind { get; set; }
        public Diagram.Core.PropertiesPanelVisibility PropertiesPanelVisibility { get; set; }
        /// <summary>
        /// These are stored, but nothing draws a grid, page breaks, rulers or a pan-and-zoom panel,
        /// or sizes a page by PaperKind, as DevExpress does.
        /// </summary>
        public bool ShowGrid { get; set; }
        public bool ShowPageBreaks { get; set; }
        public bool ShowPanAndZoomPanel { get; set; }
        public bool ShowRulers { get; set; }
    }

    /// <summary>A shape (or connector) of a diagram, with its own Tag.</summary>
    public class DiagramItem
    {
        public string Content { get; set; }
        public RectangleF Bounds { get; set; }
        public Color Background { get; set; }
        public Color Foreground { get; set; }
        public object Tag { get; set; }
        public int? BeginItem { get; set; }
        public int? EndItem { get; set; }
        public bool IsConnector => BeginItem.HasValue && EndItem.HasValue;
    }

    public class DiagramPage { public object Tag { get; set; } }

    public class DiagramSelectionChangedEventArgs : EventArgs { }

    /// <summary>
    /// Shows a diagram document read by LoadDocument and selects a shape on a click. The document
    /// is XML: a root element "Diagram" with an optional Tag, and "Shape" elements with X, Y,
    /// Width, Height, Content, optional Background and Foreground (#AARRGGBB) and Tag, and
    /// "Connector" elements with BeginItem and EndItem (0-based shape numbers). A Tag is text, with
    /// a TagType naming the type whose converter (ObjectConverter.Instance) turns it into the value.
    /// </summary>
    public class DiagramControl : Control, ISupportInitialize
    {
        public DiagramControl() { DoubleBuffered = true; BackColor = Color.White; }

        public DiagramOptionsBehavior OptionsBehavior { get; } = new DiagramOptionsBehavior();
        public DiagramOptionsProtection OptionsProtection { get; } = new DiagramOptionsProtection();
        public DiagramOptionsView OptionsView { get; } = new DiagramOptionsView();
        public DiagramPage Page { get; private set; } = new DiagramPage();
        public List<DiagramItem> Items { get; } = new List<DiagramItem>();
        public List<DiagramItem> SelectedItems { get; } = new List<DiagramItem>();
        public event EventHandler<DiagramSelectionChangedEventArgs> SelectionChanged;
        public void BeginInit() { }
        public void EndInit() { }

        public void NewDocument()
        {
            Items.Clear();
            SelectedItems.Clear();
            Page = new DiagramPage();
            Invalidate();
        }

        public void LoadDocument(Stream stream)
        {
            NewDocument();
            var root = XDocument.Load(stream).Root;
            Page.Tag = ReadTag(root);
            foreach (var element in root.Elements())
            {
                var item = new DiagramItem { Content = (string)element.Attribute("Content"), Tag = ReadTag(element) };
                if (element.Name.LocalName == "Connector")
                {
                    item.BeginItem = (int?)element.Attribute("BeginItem");
                    item.EndItem = (int?)element.Attribute("EndItem");
                }
                else
                {
                    item.Bounds = new RectangleF(Number(element, "X"), Number(element, "Y"), Number(element, "Width", 100), Number(element, "Height", 50));
                    item.Background = ReadColor(element, "Background", Color.FromArgb(0, 114, 198));
                    item.Foreground = ReadColor(element, "Foreground", Color.White);
                }
                Items.Add(item);
            }
            Invalidate();
        }

        private static float Number(XElement element, string name, float missing = 0) =>
            element.Attribute(name) == null ? missing : float.Parse(element.Attribute(name).Value, CultureInfo.InvariantCulture);

        private static Color ReadColor(XElement element, string name, Color missing) =>
            element.Attribute(name) == null ? missing : Color.FromArgb(int.Parse(element.Attribute(name).Value.TrimStart('#'), NumberStyles.HexNumber));

        private static object ReadTag(XElement element)
        {
            var text = (string)element.Attribute("Tag");
            if (text == null) return null;
            var type = ObjectConverter.Instance.FindType((string)element.Attribute("TagType") ?? string.Empty);
            return type == null ? text : ObjectConverter.Instance.ConvertFromString(type, text);
        }

        /// <summary>Selects the shapes given (none clears the selection) and raises SelectionChanged.</summary>
        public void SelectItems(params DiagramItem[] items)
        {
            SelectedItems.Clear();
            SelectedItems.AddRange(items);
            Invalidate();
            SelectionChanged?.Invoke(this, new DiagramSelectionChangedEventArgs());
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var hit = Items.LastOrDefault(i => !i.IsConnector && i.Bounds.Contains(e.Location));
            if (hit != null) SelectItems(hit); else if (SelectedItems.Count > 0) SelectItems();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            foreach (var c in Items.Where(i => i.IsConnector && i.BeginItem < Items.Count && i.EndItem < Items.Count))
            {
                RectangleF a = Items[c.BeginItem.Value].Bounds, b = Items[c.EndItem.Value].Bounds;
                using (var pen = new Pen(Color.DimGray, 2) { CustomEndCap = new System.Drawing.Drawing2D.AdjustableArrowCap(4, 4) })
                    e.Graphics.DrawLine(pen, a.X + a.Width / 2, a.Y + a.Height / 2, b.X + b.Width / 2, b.Y + b.Height / 2);
            }
            foreach (var item in Items.Where(i => !i.IsConnector))
            {
                var r = Rectangle.Round(item.Bounds);
                using (var back = new SolidBrush(item.Background)) e.Graphics.FillRectangle(back, r);
                if (SelectedItems.Contains(item)) using (var pen = new Pen(Color.Orange, 3)) e.Graphics.DrawRectangle(pen, r);
                TextRenderer.DrawText(e.Graphics, item.Content, Font, r, item.Foreground, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            }
        }
    }
}
