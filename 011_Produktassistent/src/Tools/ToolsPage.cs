/*
 * Shows a list of tool pages as tiles and puts the chosen tool's content into the right-hand
 * panel. The constructor binds the page list to the grid. A tile click resolves the clicked row's
 * Page and hands it to SetPage, which clears the panel and runs that page's SetContentAction to
 * fill it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Views.Tile;
using DevExpressHelpers;
using Produktassistent.Commands;
using Produktassistent.Controls;
using Produktassistent.Properties;
using Produktassistent.Services;
using ViewModels.ProductAssistant;

namespace Produktassistent.Tools
{
    public partial class ToolsPage : UserControl
    {
        /// <summary>
        /// One tile row: Name feeds the tile's text column, Icon feeds the "elmIcon" element, and
        /// SetContentAction fills pnlTool.
        /// </summary>
        private class Page
        {
            public int Color { get; set; }
            public Image Icon { get; set; }
            public string Name { get; set; }
            public Action SetContentAction = null;
        }

        private Page _selectedPage = null;

        private Page GetDatabaseToolsPage() {
            return new Page() {
                Color = -1,
                Icon = Resources.cloud_ok_16,
                Name = "Datenbank-Tools",
                SetContentAction = SetDatabaseToolsContent
            };
        }
        private DatabaseToolsPage databaseTools = null;

        public ToolsPage() {
            InitializeComponent();
            List<Page> toolPages = new List<Page>();
            toolPages.Add(GetDatabaseToolsPage());
            grdToolPages.DataSource = toolPages;
        }

        private void SetPage(Page page)
        {
            // Clicking the already selected page returns here, so its content is not cleared and
            // added again.
            if (Equals(_selectedPage, page))
                return;
            // Only the control is removed from the panel; the page object stays in its field and
            // is added back later.
            pnlTool.Controls.Clear();
            _selectedPage = page;
            page.SetContentAction?.Invoke();
            lblSelectTool.Visible = page == null;
        }
        private void SetDatabaseToolsContent()
        {
            // The view model and page are built on first use only, so switching away and back
            // keeps the same instance and bindings.
            if (databaseTools == null)
            {
                var commands = new ProductAssistantCommandFactory();
                var factory = new ServiceFactory();
                DatabaseToolsViewModel viewModel = new DatabaseToolsViewModel(commands, factory);
                databaseTools = new DatabaseToolsPage()
                {
                    Dock = DockStyle.Fill
                };
                databaseTools.SetBindings(viewModel);
            }
            pnlTool.Controls.Add(databaseTools);
        }

        private void tvPages_ItemCustomize(object sender, TileViewItemCustomizeEventArgs e)
        {
            Page page = e.GetObjectRow<Page>();
            TileItemElement elmIcon = e.GetElementByName("elmIcon");
            // Each tile's icon comes from its own row, which replaces the template image.
            elmIcon.Image = page.Icon;
        }

        private void tvPages_ItemClick(object sender, TileViewItemClickEventArgs e)
        {
            // A click that hits no tile has no item and is ignored.
            if (e.Item == null)
                return;
            Page page = (Page)tvPages.GetRow(e.Item.RowHandle);
            SetPage(page);
        }
    }
}
