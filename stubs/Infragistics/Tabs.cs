// Stand-in for the Infragistics tab control, which is not served: a tab control whose pages
// carry a Tab that can be selected and hidden. Own code written from 010's activation dialog.
using System.Collections.Generic;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
    /// <summary>The tab of one page; a hidden tab leaves the tab strip and comes back in its place.</summary>
    public class UltraTab
    {
        internal UltraTab(UltraTabPageControl page) { TabPage = page; }
        public UltraTabPageControl TabPage { get; }
        internal UltraTabControl Owner { get; set; }
        private bool _visible = true;
        public bool Visible { get => _visible; set { _visible = value; Owner?.Arrange(); } }
        public string Text { get => TabPage.Text; set => TabPage.Text = value; }
    }

    public class UltraTabPageControl : TabPage
    {
        public UltraTabPageControl() { Tab = new UltraTab(this); }
        public UltraTab Tab { get; }
    }

    public class UltraTabsCollection : List<UltraTab> { }

    public class UltraTabControl : TabControl
    {
        public UltraTabsCollection Tabs { get; } = new UltraTabsCollection();

        /// <summary>Adds a page and its tab.</summary>
        public void AddPage(UltraTabPageControl page, string text)
        {
            page.Text = text; page.Tab.Owner = this; Tabs.Add(page.Tab); Arrange();
        }

        public new UltraTab SelectedTab
        {
            get => (base.SelectedTab as UltraTabPageControl)?.Tab;
            set { if (value != null && value.Visible) base.SelectedTab = value.TabPage; }
        }

        internal void Arrange()
        {
            var selected = base.SelectedTab;
            TabPages.Clear();
            foreach (var tab in Tabs) if (tab.Visible) TabPages.Add(tab.TabPage);
            if (selected != null && TabPages.Contains(selected)) base.SelectedTab = selected;
        }
    }
}
