// Stand-in for the DevExpress WinForms controls (not served): the navigation frame and its pages,
// the tab pane, the collapsible navigation pane, the accordion menu and the fluent design form,
// built on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;

namespace DevExpress.XtraBars.Navigation
{
    /// <summary>
    /// Imitates the DevExpress navigation frame, tab pane, navigation pane, accordion and fluent
    /// design form with WinForms panels and flat buttons. Each frame shows one docked page at a
    /// time. The tab pane and the navigation pane add a button for each page, and the button
    /// selects that page. The accordion rebuilds its buttons whenever an element changes.
    /// </summary>
    public enum NavigationPaneState { Default, Expanded, Collapsed }
    public enum AccordionControlViewType { Standard, HamburgerMenu }
    public enum AccordionControlState { Normal, Minimized }
    public enum ScrollBarMode { Default, Auto, Fluent, Hidden, Touch }
    public enum ElementStyle { Group, Item }

    public class SelectedPageChangedEventArgs : EventArgs
    {
        public SelectedPageChangedEventArgs(NavigationPageBase oldPage, NavigationPageBase page) { OldPage = oldPage; Page = page; }
        public NavigationPageBase OldPage { get; }
        public NavigationPageBase Page { get; }
    }

    public delegate void SelectedPageChangedEventHandler(object sender, SelectedPageChangedEventArgs e);

    public class StateChangedEventArgs : EventArgs
    {
        public StateChangedEventArgs(NavigationPaneState oldState, NavigationPaneState state) { OldState = oldState; State = state; }
        public NavigationPaneState OldState { get; }
        public NavigationPaneState State { get; }
    }

    public delegate void StateChangedEventHandler(object sender, StateChangedEventArgs e);

    public class NavigationPageImageOptions
    {
        public Image Image { get; set; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
    }

    public class NavigationPageBase : Panel
    {
        private string caption;
        public string Caption { get => caption; set { caption = value; CaptionChanged?.Invoke(this, EventArgs.Empty); } }
        public string PageText { get; set; }
        public Padding BackgroundPadding { get => Padding; set => Padding = value; }
        public NavigationPageImageOptions ImageOptions { get; } = new NavigationPageImageOptions();
        internal event EventHandler CaptionChanged;
        internal string HeaderText => string.IsNullOrEmpty(PageText) ? Caption : PageText;
    }

    public class NavigationPage : NavigationPageBase { }
    public class TabNavigationPage : NavigationPageBase { }

    public class NavigationPageCollection : List<NavigationPageBase>
    {
        internal NavigationFrame Owner;
        public void AddRange(NavigationPageBase[] pages) { foreach (var p in pages) Add(p); }
        public new void Add(NavigationPageBase page) { base.Add(page); Owner.OnPageAdded(page); }
    }

    public class TransitionAnimationProperties { public int FrameInterval { get; set; } }

    /// <summary>Shows one of its pages at a time; setting SelectedPage switches and raises SelectedPageChanged.</summary>
    public class NavigationFrame : Panel, ISupportInitialize
    {
        private NavigationPageBase selectedPage;

        public NavigationFrame() { Pages = new NavigationPageCollection { Owner = this }; }

        public NavigationPageCollection Pages { get; }
        /// <summary>
        /// AllowTransitionAnimation and TransitionAnimationProperties are ignored, so pages switch
        /// at once, unlike DevExpress, where a page change can play an animated transition.
        /// </summary>
        public DefaultBoolean AllowTransitionAnimation { get; set; }
        public TransitionAnimationProperties TransitionAnimationProperties { get; } = new TransitionAnimationProperties();
        public Size RegularSize { get; set; }
        public event SelectedPageChangedEventHandler SelectedPageChanged;

        public NavigationPageBase SelectedPage
        {
            get => selectedPage;
            set
            {
                if (selectedPage == value) return;
                var old = selectedPage;
                selectedPage = value;
                ShowSelectedPage();
                SelectedPageChanged?.Invoke(this, new SelectedPageChangedEventArgs(old, value));
            }
        }

        public int SelectedPageIndex { get => Pages.IndexOf(selectedPage); set => SelectedPage = Pages[value]; }

        internal virtual void OnPageAdded(NavigationPageBase page)
        {
            if (page.Parent != this) Controls.Add(page);
            page.Dock = DockStyle.Fill;
            page.Visible = page == selectedPage;
        }

        protected virtual void ShowSelectedPage()
        {
            foreach (var page in Pages) page.Visible = page == selectedPage;
            selectedPage?.BringToFront();
        }

        public void BeginInit() { }
        public void EndInit() { ShowSelectedPage(); }
    }

    /// <summary>A navigation frame with a row of tab buttons above its pages.</summary>
    public class TabPane : NavigationFrame
    {
        private readonly FlowLayoutPanel header = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 30, WrapContents = false };

        public TabPane() { Controls.Add(header); }

        internal override void OnPageAdded(NavigationPageBase page)
        {
            base.OnPageAdded(page);
            var tab = new Button { Text = page.HeaderText, AutoSize = true, FlatStyle = FlatStyle.Flat, Tag = page };
            page.CaptionChanged += (s, e) => tab.Text = page.HeaderText;
            tab.Click += (s, e) => SelectedPage = page;
            header.Controls.Add(tab);
        }

        protected override void ShowSelectedPage()
        {
            base.ShowSelectedPage();
            foreach (Button tab in header.Controls) tab.Font = new Font(Font, tab.Tag == SelectedPage ? FontStyle.Bold : FontStyle.Regular);
            header.SendToBack();
        }
    }

    /// <summary>A pane at a side: a strip of page buttons and, unless collapsed, the selected page at RegularSize.</summary>
    public class NavigationPane : NavigationFrame
    {
        private const int StripWidth = 46;
        private readonly FlowLayoutPanel strip = new FlowLayoutPanel { Dock = DockStyle.Right, Width = StripWidth, FlowDirection = FlowDirection.TopDown, BackColor = SystemColors.ControlLight };
        private NavigationPaneState state;

        public NavigationPane() { Controls.Add(strip); }

        public event StateChangedEventHandler StateChanged;

        public NavigationPaneState State
        {
            get => state;
            set
            {
                if (state == value) return;
                var old = state;
                state = value;
                ApplyState();
                StateChanged?.Invoke(this, new StateChangedEventArgs(old, value));
            }
        }

        private void ApplyState()
        {
            if (state == NavigationPaneState.Collapsed) Width = StripWidth;
            else if (RegularSize.Width > 0) Width = RegularSize.Width;
            foreach (var page in Pages) page.Visible = state != NavigationPaneState.Collapsed && page == SelectedPage;
        }

        internal override void OnPageAdded(NavigationPageBase page)
        {
            base.OnPageAdded(page);
            var button = new Button { Width = StripWidth - 6, Height = 80, Text = page.HeaderText, Tag = page, FlatStyle = FlatStyle.Flat, Font = new Font(Font.FontFamily, 7F) };
            page.CaptionChanged += (s, e) => button.Text = page.HeaderText;
            button.Click += (s, e) =>
            {
                if (SelectedPage == page) State = State == NavigationPaneState.Collapsed ? NavigationPaneState.Default : NavigationPaneState.Collapsed;
                else { SelectedPage = page; if (State == NavigationPaneState.Collapsed) State = NavigationPaneState.Default; }
            };
            strip.Controls.Add(button);
        }

        protected override void ShowSelectedPage()
        {
            base.ShowSelectedPage();
            if (state == NavigationPaneState.Collapsed && SelectedPage != null) SelectedPage.Visible = false;
            strip.SendToBack();
        }
    }

    public class AccordionElementImageOptions
    {
        internal AccordionControlElement Owner;
        private Image image;
        public Image Image { get => image; set { image = value; Owner?.Changed(); } }
        public Utils.Svg.SvgImage SvgImage { get; set; }
    }

    /// <summary>A menu entry of the accordion; a click on it raises Click.</summary>
    public class AccordionControlElement : Component
    {
        private bool visible = true;
        private string text;
        internal AccordionControl Owner;

        public AccordionControlElement() { ImageOptions = new AccordionElementImageOptions { Owner = this }; }

        public string Name { get; set; }
        public string Text { get => text; set { text = value; Changed(); } }
        public string Hint { get; set; }
        /// <summary>
        /// Style is stored but not used: a Group draws like an Item, whereas in DevExpress a group
        /// is an expandable header over its own child elements.
        /// </summary>
        public ElementStyle Style { get; set; }
        public AccordionElementImageOptions ImageOptions { get; }
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public bool Visible { get => visible; set { visible = value; Changed(); } }
        public event EventHandler Click;

        internal void Changed() => Owner?.ShowElements();

        /// <summary>Raises Click, as a click on the entry does.</summary>
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }

    public class AccordionControlElementCollection : List<AccordionControlElement>
    {
        internal AccordionControl Owner;
        /// <summary>
        /// Only AddRange sets each element's Owner and redraws. Add, inherited from List, does
        /// neither, so an element added that way shows no button and its changes redraw nothing,
        /// unlike DevExpress, where Add shows the element.
        /// </summary>
        public void AddRange(AccordionControlElement[] elements) { foreach (var e in elements) { e.Owner = Owner; Add(e); } Owner.ShowElements(); }
    }

    public class AccordionOptionsMinimizing { public AccordionControlState State { get; set; } }

    /// <summary>A vertical menu of its visible elements, each a flat button with image and text.</summary>
    public class AccordionControl : Panel, ISupportInitialize
    {
        private readonly ToolTip toolTip = new ToolTip();

        public AccordionControl() { Elements = new AccordionControlElementCollection { Owner = this }; BackColor = Color.FromArgb(45, 45, 48); ForeColor = Color.White; }

        public AccordionControlElementCollection Elements { get; }
        public AccordionControlViewType ViewType { get; set; }
        public ScrollBarMode ScrollBarMode { get; set; }
        public AccordionOptionsMinimizing OptionsMinimizing { get; } = new AccordionOptionsMinimizing();

        internal void ShowElements()
        {
            SuspendLayout();
            Controls.Clear();
            foreach (var element in Elements.Where(e => e.Visible).Reverse())
            {
                var button = new Button
                {
                    Text = element.Text, Image = element.Image, Tag = element, Dock = DockStyle.Top, Height = 40, ForeColor = ForeColor, BackColor = BackColor,
                    FlatStyle = FlatStyle.Flat, TextAlign = ContentAlignment.MiddleLeft, ImageAlign = ContentAlignment.MiddleLeft,
                    TextImageRelation = TextImageRelation.ImageBeforeText, Padding = new Padding(8, 0, 0, 0),
                };
                button.FlatAppearance.BorderSize = 0;
                button.Click += (s, e) => element.PerformClick();
                if (!string.IsNullOrEmpty(element.Hint)) toolTip.SetToolTip(button, element.Hint);
                Controls.Add(button);
            }
            ResumeLayout();
        }

        public void BeginInit() { }
        /// <summary>
        /// Only the Normal state is handled, by widening to at least 170. Minimized does not shrink
        /// the control to its icons as DevExpress does, and ViewType and ScrollBarMode are never
        /// read.
        /// </summary>
        public void EndInit() { if (OptionsMinimizing.State == AccordionControlState.Normal) Width = Math.Max(Width, 170); }
    }
}

namespace DevExpress.XtraBars.FluentDesignSystem
{
    public class FormIconOptions { public bool ShowIcon { get; set; } = true; }
    public class LookAndFeel { public string SkinName { get; set; } public bool UseDefaultLookAndFeel { get; set; } = true; }

    /// <summary>A form with a title bar control, a navigation control at its left and a content container.</summary>
    public class FluentDesignForm : Form
    {
        public FluentDesignFormContainer ControlContainer { get; set; }
        public FluentDesignFormControl FluentDesignFormControl { get; set; }
        public Control NavigationControl { get; set; }
        public FormIconOptions IconOptions { get; } = new FormIconOptions();
        public LookAndFeel LookAndFeel { get; } = new LookAndFeel();

        /// <summary>
        /// Only the title bar is docked here. NavigationControl and ControlContainer are not
        /// arranged, and LookAndFeel.SkinName is not applied, unlike DevExpress, which lays them
        /// out and paints with the skin.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            ShowIcon = IconOptions.ShowIcon;
            if (FluentDesignFormControl != null) { FluentDesignFormControl.Dock = DockStyle.Top; FluentDesignFormControl.Text = Text; FluentDesignFormControl.SendToBack(); }
            base.OnLoad(e);
        }
    }

    public class FluentDesignFormContainer : Panel { }

    /// <summary>The title bar of a fluent design form: shows the form's text.</summary>
    public class FluentDesignFormControl : Control, ISupportInitialize
    {
        public FluentDesignFormControl() { Height = 40; BackColor = Color.FromArgb(0, 114, 198); ForeColor = Color.White; }
        public FluentDesignForm FluentDesignForm { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (var font = new Font(Font.FontFamily, 11F))
                TextRenderer.DrawText(e.Graphics, FluentDesignForm?.Text ?? Text, font, ClientRectangle, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }
    }
}
