// Stand-in for the Infragistics WinForms controls, which are not served: label, button, group box,
// panel, text editor, check editor, picture box and progress bar, each on the WinForms control
// that does the same work. Own code written from the suite's forms.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Appearance = Infragistics.Win.Appearance;

namespace Infragistics.Win.Misc
{
    public enum GroupBoxViewStyle { Default, Office2000, Office2003, Office2007, Rectangular }

    public class UltraLabel : Label
    {
        private Appearance _appearance;
        private Color _back, _fore; private Font _font; private Cursor _cursor;
        public Appearance Appearance { get => _appearance; set { _appearance = value; value?.ApplyTo(this); } }
        /// <summary>Taken over while the mouse is on the label, when UseHotTracking is True.</summary>
        public Appearance HotTrackAppearance { get; set; }
        public DefaultableBoolean UseHotTracking { get; set; }
        public bool UseAppStyling { get; set; } = true;
        public DefaultableBoolean UseOsThemes { get; set; }
        public Color BackColorInternal { get => BackColor; set => BackColor = value; }

        protected override void OnMouseEnter(System.EventArgs e)
        {
            base.OnMouseEnter(e);
            if (UseHotTracking != DefaultableBoolean.True || HotTrackAppearance == null) return;
            _back = BackColor; _fore = ForeColor; _font = Font; _cursor = Cursor;
            HotTrackAppearance.ApplyTo(this);
        }

        protected override void OnMouseLeave(System.EventArgs e)
        {
            base.OnMouseLeave(e);
            if (_font == null) return;
            BackColor = _back; ForeColor = _fore; Font = _font; Cursor = _cursor; _font = null;
        }
    }

    public class UltraButton : Button
    {
        private Appearance _appearance;
        public Appearance Appearance { get => _appearance; set { _appearance = value; value?.ApplyTo(this); FitImage(); } }
        public bool UseAppStyling { get; set; } = true;
        private Size _imageSize;
        /// <summary>The size the appearance's image is drawn at.</summary>
        public Size ImageSize { get => _imageSize; set { _imageSize = value; FitImage(); } }
        private void FitImage() { if (Image != null && !_imageSize.IsEmpty && Image.Size != _imageSize) Image = new Bitmap(Image, _imageSize); }
    }

    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        private Appearance _appearance;
        public Appearance Appearance { get => _appearance; set { _appearance = value; value?.ApplyTo(this); } }
        public Appearance HeaderAppearance { get; set; }
        public GroupBoxViewStyle ViewStyle { get; set; }
        public bool UseAppStyling { get; set; } = true;
    }

    /// <summary>
    /// A panel whose children go into its ClientArea, which fills it. A designer adds the children
    /// before it sizes the panel: until the panel is shown, the client area takes each new size of
    /// the panel at once without moving the children, and a scaling of the form scales the children
    /// but not the client area, so the children's anchors are measured from the panel's own size.
    /// </summary>
    public class UltraPanel : Panel
    {
        private sealed class ClientAreaPanel : Panel
        {
            protected override void ScaleControl(SizeF factor, BoundsSpecified specified) { }
        }

        private Appearance _appearance;
        public UltraPanel() { ClientArea = new ClientAreaPanel { Dock = DockStyle.Fill }; Controls.Add(ClientArea); }
        public Panel ClientArea { get; }
        protected override void OnSizeChanged(System.EventArgs e)
        {
            if (!IsHandleCreated) { ClientArea.SuspendLayout(); ClientArea.Bounds = DisplayRectangle; ClientArea.ResumeLayout(false); }
            base.OnSizeChanged(e);
        }
        public Appearance Appearance { get => _appearance; set { _appearance = value; value?.ApplyTo(this); } }
        public bool UseAppStyling { get; set; } = true;
        public DefaultableBoolean UseOsThemes { get; set; }
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public ScrollBars Scrollbars { get => ScrollBars; set => ScrollBars = value; }
        public bool UseAppStyling { get; set; } = true;
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraCheckEditor : CheckBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraPictureBox : PictureBox
    {
        private Appearance _appearance;
        public Appearance Appearance { get => _appearance; set { _appearance = value; value?.ApplyTo(this); } }
        public new object Image { get => base.Image; set { base.Image = value as System.Drawing.Image; SizeMode = PictureBoxSizeMode.Zoom; } }
        public new UIElementBorderStyle BorderStyle
        {
            get => base.BorderStyle == System.Windows.Forms.BorderStyle.None ? UIElementBorderStyle.None : UIElementBorderStyle.Solid;
            set => base.BorderStyle = value == UIElementBorderStyle.None || value == UIElementBorderStyle.Default ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle;
        }
        public Color BorderShadowColor { get; set; }
        public bool UseAppStyling { get; set; } = true;
        public DefaultableBoolean UseOsThemes { get; set; }
    }
}

namespace Infragistics.Win.UltraWinProgressBar
{
    public class UltraProgressBar : ProgressBar { }
}
