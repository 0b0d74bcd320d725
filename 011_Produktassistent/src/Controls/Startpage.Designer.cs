namespace Produktassistent.Controls
{
    partial class Startpage
    {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (vm != null)
            {
                PropertyBinding.CleanupBindings(this);
                vm.PropertyChanged -= VM_PropertyChanged;
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition1 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition2 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition3 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition1 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition2 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement tileViewItemElement1 = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement tileViewItemElement2 = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement tileViewItemElement3 = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement tileViewItemElement4 = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            this.colTypeIcon = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.picTypeIcon = new DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit();
            this.colTitle = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colVisibleFrom = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colText = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.lblProducts = new DevExpress.XtraEditors.LabelControl();
            this.lblTools = new DevExpress.XtraEditors.LabelControl();
            this.picTools = new DevExpress.XtraEditors.PictureEdit();
            this.picProducts = new DevExpress.XtraEditors.PictureEdit();
            this.picCongaLogo = new DevExpress.XtraEditors.PictureEdit();
            this.picCongaRings = new DevExpress.XtraEditors.PictureEdit();
            this.grdNews = new DevExpress.XtraGrid.GridControl();
            this.tvNews = new DevExpress.XtraGrid.Views.Tile.TileView();
            this.pnlHeaderNews = new System.Windows.Forms.Panel();
            this.lblHeaderNews = new DevExpress.XtraEditors.LabelControl();
            this.picHeaderNews = new DevExpress.XtraEditors.PictureEdit();
            this.lblSetups = new DevExpress.XtraEditors.LabelControl();
            this.picSetups = new DevExpress.XtraEditors.PictureEdit();
            this.flyoutPanelNews = new DevExpress.Utils.FlyoutPanel();
            this.flyoutPanelControlNews = new DevExpress.Utils.FlyoutPanelControl();
            this.cmdOpenFlyoutNews = new DevExpress.XtraEditors.SimpleButton();
            this.pnlSetups = new System.Windows.Forms.Panel();
            this.pnlTools = new System.Windows.Forms.Panel();
            this.pnlProducts = new System.Windows.Forms.Panel();
            this.tableLayout = new System.Windows.Forms.TableLayoutPanel();
            this.tblLayoutSetups = new System.Windows.Forms.TableLayoutPanel();
            this.tblLayoutTools = new System.Windows.Forms.TableLayoutPanel();
            this.tblLayoutProducts = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.picTypeIcon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picTools.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picProducts.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picCongaLogo.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picCongaRings.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdNews)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tvNews)).BeginInit();
            this.pnlHeaderNews.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderNews.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picSetups.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.flyoutPanelNews)).BeginInit();
            this.flyoutPanelNews.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.flyoutPanelControlNews)).BeginInit();
            this.flyoutPanelControlNews.SuspendLayout();
            this.pnlSetups.SuspendLayout();
            this.pnlTools.SuspendLayout();
            this.pnlProducts.SuspendLayout();
            this.tableLayout.SuspendLayout();
            this.tblLayoutSetups.SuspendLayout();
            this.tblLayoutTools.SuspendLayout();
            this.tblLayoutProducts.SuspendLayout();
            this.SuspendLayout();
            // 
            // colTypeIcon
            // 
            this.colTypeIcon.Caption = "Icon";
            this.colTypeIcon.ColumnEdit = this.picTypeIcon;
            this.colTypeIcon.FieldName = "TypeIcon";
            this.colTypeIcon.Name = "colTypeIcon";
            this.colTypeIcon.Visible = true;
            this.colTypeIcon.VisibleIndex = 0;
            // 
            // picTypeIcon
            // 
            this.picTypeIcon.Name = "picTypeIcon";
            // 
            // colTitle
            // 
            this.colTitle.AppearanceCell.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.colTitle.AppearanceCell.Options.UseFont = true;
            this.colTitle.Caption = "Titel";
            this.colTitle.FieldName = "Title";
            this.colTitle.Name = "colTitle";
            this.colTitle.Visible = true;
            this.colTitle.VisibleIndex = 1;
            // 
            // colVisibleFrom
            // 
            this.colVisibleFrom.Caption = "Sichtbar ab";
            this.colVisibleFrom.FieldName = "colVisibleFrom";
            this.colVisibleFrom.Name = "colVisibleFrom";
            this.colVisibleFrom.UnboundType = DevExpress.Data.UnboundColumnType.String;
            this.colVisibleFrom.Visible = true;
            this.colVisibleFrom.VisibleIndex = 2;
            // 
            // colText
            // 
            this.colText.Caption = "Text";
            this.colText.FieldName = "Text";
            this.colText.Name = "colText";
            this.colText.Visible = true;
            this.colText.VisibleIndex = 3;
            // 
            // lblProducts
            // 
            this.lblProducts.Appearance.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblProducts.Appearance.Options.UseFont = true;
            this.lblProducts.Appearance.Options.UseTextOptions = true;
            this.lblProducts.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblProducts.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblProducts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblProducts.Location = new System.Drawing.Point(96, 107);
            this.lblProducts.Name = "lblProducts";
            this.lblProducts.Size = new System.Drawing.Size(94, 29);
            this.lblProducts.TabIndex = 5;
            this.lblProducts.Text = "Produkte";
            this.lblProducts.Visible = false;
            this.lblProducts.Click += new System.EventHandler(lblProducts_Click);
            // 
            // lblTools
            // 
            this.lblTools.Appearance.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblTools.Appearance.Options.UseFont = true;
            this.lblTools.Appearance.Options.UseTextOptions = true;
            this.lblTools.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblTools.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblTools.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblTools.Location = new System.Drawing.Point(96, 107);
            this.lblTools.Name = "lblTools";
            this.lblTools.Size = new System.Drawing.Size(94, 29);
            this.lblTools.TabIndex = 7;
            this.lblTools.Text = "Tools";
            this.lblTools.Click += new System.EventHandler(lblTools_Click);
            // 
            // picTools
            // 
            this.picTools.Cursor = System.Windows.Forms.Cursors.Hand;
            this.picTools.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picTools.EditValue = global::Produktassistent.Properties.Resources.tools_large_3x;
            this.picTools.Location = new System.Drawing.Point(96, 7);
            this.picTools.Name = "picTools";
            this.picTools.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picTools.Properties.Appearance.Options.UseBackColor = true;
            this.picTools.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picTools.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picTools.Size = new System.Drawing.Size(94, 94);
            this.picTools.TabIndex = 6;
            this.picTools.Click += new System.EventHandler(this.picTools_Click);
            // 
            // picProducts
            // 
            this.picProducts.Cursor = System.Windows.Forms.Cursors.Hand;
            this.picProducts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picProducts.EditValue = global::Produktassistent.Properties.Resources.machine_learning_large_3x;
            this.picProducts.Location = new System.Drawing.Point(96, 7);
            this.picProducts.Name = "picProducts";
            this.picProducts.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picProducts.Properties.Appearance.Options.UseBackColor = true;
            this.picProducts.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picProducts.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picProducts.Size = new System.Drawing.Size(94, 94);
            this.picProducts.TabIndex = 4;
            this.picProducts.Visible = false;
            this.picProducts.Click += new System.EventHandler(this.picProducts_Click);
            // 
            // picCongaLogo
            // 
            this.picCongaLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.picCongaLogo.EditValue = global::Produktassistent.Properties.Resources.lets_conga;
            this.picCongaLogo.Location = new System.Drawing.Point(3, 431);
            this.picCongaLogo.Name = "picCongaLogo";
            this.picCongaLogo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picCongaLogo.Properties.Appearance.Options.UseBackColor = true;
            this.picCongaLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picCongaLogo.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picCongaLogo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picCongaLogo.Size = new System.Drawing.Size(292, 96);
            this.picCongaLogo.TabIndex = 0;
            // 
            // picCongaRings
            // 
            this.picCongaRings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.picCongaRings.EditValue = global::Produktassistent.Properties.Resources.conga_circle;
            this.picCongaRings.Location = new System.Drawing.Point(621, 326);
            this.picCongaRings.Margin = new System.Windows.Forms.Padding(0);
            this.picCongaRings.Name = "picCongaRings";
            this.picCongaRings.Properties.AllowFocused = false;
            this.picCongaRings.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picCongaRings.Properties.Appearance.Options.UseBackColor = true;
            this.picCongaRings.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picCongaRings.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picCongaRings.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picCongaRings.Size = new System.Drawing.Size(410, 395);
            this.picCongaRings.TabIndex = 1;
            // 
            // grdNews
            // 
            this.grdNews.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grdNews.Location = new System.Drawing.Point(5, 40);
            this.grdNews.MainView = this.tvNews;
            this.grdNews.Name = "grdNews";
            this.grdNews.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.picTypeIcon});
            this.grdNews.Size = new System.Drawing.Size(255, 327);
            this.grdNews.TabIndex = 8;
            this.grdNews.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.tvNews});
            // 
            // tvNews
            // 
            this.tvNews.Appearance.EmptySpace.BackColor = System.Drawing.SystemColors.Control;
            this.tvNews.Appearance.EmptySpace.Options.UseBackColor = true;
            this.tvNews.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.colTypeIcon,
            this.colTitle,
            this.colVisibleFrom,
            this.colText});
            this.tvNews.GridControl = this.grdNews;
            this.tvNews.Name = "tvNews";
            this.tvNews.OptionsTiles.GroupTextPadding = new System.Windows.Forms.Padding(12, 8, 12, 8);
            this.tvNews.OptionsTiles.IndentBetweenGroups = 0;
            this.tvNews.OptionsTiles.IndentBetweenItems = 0;
            this.tvNews.OptionsTiles.ItemSize = new System.Drawing.Size(308, 120);
            this.tvNews.OptionsTiles.LayoutMode = DevExpress.XtraGrid.Views.Tile.TileViewLayoutMode.Kanban;
            this.tvNews.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.tvNews.OptionsTiles.Padding = new System.Windows.Forms.Padding(0);
            this.tvNews.OptionsTiles.RowCount = 0;
            tableColumnDefinition1.Length.Value = 32D;
            tableColumnDefinition2.Length.Value = 198D;
            tableColumnDefinition3.Length.Value = 54D;
            this.tvNews.TileColumns.Add(tableColumnDefinition1);
            this.tvNews.TileColumns.Add(tableColumnDefinition2);
            this.tvNews.TileColumns.Add(tableColumnDefinition3);
            tableRowDefinition1.Length.Value = 27D;
            tableRowDefinition2.Length.Value = 77D;
            this.tvNews.TileRows.Add(tableRowDefinition1);
            this.tvNews.TileRows.Add(tableRowDefinition2);
            tileViewItemElement1.Column = this.colTypeIcon;
            tileViewItemElement1.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            tileViewItemElement1.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.Squeeze;
            tileViewItemElement1.ImageOptions.ImageSize = new System.Drawing.Size(24, 24);
            tileViewItemElement1.Text = "colTypeIcon";
            tileViewItemElement1.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            tileViewItemElement2.Appearance.Normal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            tileViewItemElement2.Appearance.Normal.Options.UseFont = true;
            tileViewItemElement2.Column = this.colTitle;
            tileViewItemElement2.ColumnIndex = 1;
            tileViewItemElement2.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            tileViewItemElement2.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.Squeeze;
            tileViewItemElement2.Text = "colTitle";
            tileViewItemElement2.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleLeft;
            tileViewItemElement2.TextLocation = new System.Drawing.Point(5, 0);
            tileViewItemElement3.Appearance.Normal.ForeColor = System.Drawing.Color.RoyalBlue;
            tileViewItemElement3.Appearance.Normal.Options.UseForeColor = true;
            tileViewItemElement3.Column = this.colVisibleFrom;
            tileViewItemElement3.ColumnIndex = 2;
            tileViewItemElement3.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            tileViewItemElement3.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.Squeeze;
            tileViewItemElement3.Text = "colVisibleFrom";
            tileViewItemElement3.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            tileViewItemElement4.Column = this.colText;
            tileViewItemElement4.ColumnIndex = 1;
            tileViewItemElement4.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            tileViewItemElement4.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.Squeeze;
            tileViewItemElement4.RowIndex = 1;
            tileViewItemElement4.Text = "colText";
            tileViewItemElement4.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.TopLeft;
            tileViewItemElement4.TextLocation = new System.Drawing.Point(5, 5);
            this.tvNews.TileTemplate.Add(tileViewItemElement1);
            this.tvNews.TileTemplate.Add(tileViewItemElement2);
            this.tvNews.TileTemplate.Add(tileViewItemElement3);
            this.tvNews.TileTemplate.Add(tileViewItemElement4);
            this.tvNews.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.tvNews_CustomUnboundColumnData);
            // 
            // pnlHeaderNews
            // 
            this.pnlHeaderNews.BackColor = System.Drawing.Color.Silver;
            this.pnlHeaderNews.Controls.Add(this.lblHeaderNews);
            this.pnlHeaderNews.Controls.Add(this.picHeaderNews);
            this.pnlHeaderNews.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeaderNews.Location = new System.Drawing.Point(2, 2);
            this.pnlHeaderNews.Name = "pnlHeaderNews";
            this.pnlHeaderNews.Size = new System.Drawing.Size(261, 35);
            this.pnlHeaderNews.TabIndex = 9;
            // 
            // lblHeaderNews
            // 
            this.lblHeaderNews.Appearance.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblHeaderNews.Appearance.Options.UseFont = true;
            this.lblHeaderNews.Location = new System.Drawing.Point(43, 5);
            this.lblHeaderNews.Name = "lblHeaderNews";
            this.lblHeaderNews.Size = new System.Drawing.Size(45, 23);
            this.lblHeaderNews.TabIndex = 1;
            this.lblHeaderNews.Text = "News";
            // 
            // picHeaderNews
            // 
            this.picHeaderNews.EditValue = global::Produktassistent.Properties.Resources.announcement;
            this.picHeaderNews.Location = new System.Drawing.Point(3, 3);
            this.picHeaderNews.Name = "picHeaderNews";
            this.picHeaderNews.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picHeaderNews.Properties.Appearance.Options.UseBackColor = true;
            this.picHeaderNews.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picHeaderNews.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picHeaderNews.Size = new System.Drawing.Size(34, 29);
            this.picHeaderNews.TabIndex = 0;
            // 
            // lblSetups
            // 
            this.lblSetups.Appearance.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblSetups.Appearance.Options.UseFont = true;
            this.lblSetups.Appearance.Options.UseTextOptions = true;
            this.lblSetups.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.lblSetups.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblSetups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblSetups.Location = new System.Drawing.Point(96, 107);
            this.lblSetups.Name = "lblSetups";
            this.lblSetups.Size = new System.Drawing.Size(94, 29);
            this.lblSetups.TabIndex = 11;
            this.lblSetups.Text = "Setups";
            this.lblSetups.Click += new System.EventHandler(this.lblSetups_Click);
            // 
            // picSetups
            // 
            this.picSetups.Cursor = System.Windows.Forms.Cursors.Hand;
            this.picSetups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picSetups.EditValue = global::Produktassistent.Properties.Resources.select_all_cloud_large_3x;
            this.picSetups.Location = new System.Drawing.Point(96, 7);
            this.picSetups.Name = "picSetups";
            this.picSetups.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picSetups.Properties.Appearance.Options.UseBackColor = true;
            this.picSetups.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picSetups.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picSetups.Size = new System.Drawing.Size(94, 94);
            this.picSetups.TabIndex = 10;
            this.picSetups.Click += new System.EventHandler(this.picSetups_Click);
            // 
            // flyoutPanelNews
            // 
            this.flyoutPanelNews.Controls.Add(this.flyoutPanelControlNews);
            this.flyoutPanelNews.Location = new System.Drawing.Point(369, 15);
            this.flyoutPanelNews.Name = "flyoutPanelNews";
            this.flyoutPanelNews.Options.AnchorType = DevExpress.Utils.Win.PopupToolWindowAnchor.Bottom;
            this.flyoutPanelNews.Options.CloseOnOuterClick = true;
            this.flyoutPanelNews.OwnerControl = this.cmdOpenFlyoutNews;
            this.flyoutPanelNews.Size = new System.Drawing.Size(265, 372);
            this.flyoutPanelNews.TabIndex = 12;
            // 
            // flyoutPanelControlNews
            // 
            this.flyoutPanelControlNews.Controls.Add(this.grdNews);
            this.flyoutPanelControlNews.Controls.Add(this.pnlHeaderNews);
            this.flyoutPanelControlNews.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flyoutPanelControlNews.FlyoutPanel = this.flyoutPanelNews;
            this.flyoutPanelControlNews.Location = new System.Drawing.Point(0, 0);
            this.flyoutPanelControlNews.Name = "flyoutPanelControlNews";
            this.flyoutPanelControlNews.Size = new System.Drawing.Size(265, 372);
            this.flyoutPanelControlNews.TabIndex = 0;
            // 
            // cmdOpenFlyoutNews
            // 
            this.cmdOpenFlyoutNews.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdOpenFlyoutNews.ImageOptions.Image = global::Produktassistent.Properties.Resources.announcement;
            this.cmdOpenFlyoutNews.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.BeforeText;
            this.cmdOpenFlyoutNews.Location = new System.Drawing.Point(819, 15);
            this.cmdOpenFlyoutNews.Name = "cmdOpenFlyoutNews";
            this.cmdOpenFlyoutNews.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light;
            this.cmdOpenFlyoutNews.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
            this.cmdOpenFlyoutNews.Size = new System.Drawing.Size(38, 30);
            this.cmdOpenFlyoutNews.TabIndex = 13;
            this.cmdOpenFlyoutNews.Click += new System.EventHandler(this.cmdOpenFlyoutNews_Click);
            // 
            // pnlSetups
            // 
            this.pnlSetups.Controls.Add(this.tblLayoutSetups);
            this.pnlSetups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSetups.Location = new System.Drawing.Point(3, 193);
            this.pnlSetups.Name = "pnlSetups";
            this.pnlSetups.Size = new System.Drawing.Size(286, 144);
            this.pnlSetups.TabIndex = 0;
            // 
            // pnlTools
            // 
            this.pnlTools.Controls.Add(this.tblLayoutTools);
            this.pnlTools.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlTools.Location = new System.Drawing.Point(295, 193);
            this.pnlTools.Name = "pnlTools";
            this.pnlTools.Size = new System.Drawing.Size(286, 144);
            this.pnlTools.TabIndex = 1;
            // 
            // pnlProducts
            // 
            this.pnlProducts.Controls.Add(this.tblLayoutProducts);
            this.pnlProducts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlProducts.Location = new System.Drawing.Point(587, 193);
            this.pnlProducts.Name = "pnlProducts";
            this.pnlProducts.Size = new System.Drawing.Size(287, 144);
            this.pnlProducts.TabIndex = 2;
            // 
            // tableLayout
            // 
            this.tableLayout.ColumnCount = 3;
            this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
            this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
            this.tableLayout.Controls.Add(this.pnlProducts, 2, 1);
            this.tableLayout.Controls.Add(this.pnlSetups, 0, 1);
            this.tableLayout.Controls.Add(this.pnlTools, 1, 1);
            this.tableLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayout.Location = new System.Drawing.Point(0, 0);
            this.tableLayout.Name = "tableLayout";
            this.tableLayout.RowCount = 3;
            this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150F));
            this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayout.Size = new System.Drawing.Size(877, 530);
            this.tableLayout.TabIndex = 14;
            // 
            // tblLayoutSetups
            // 
            this.tblLayoutSetups.ColumnCount = 3;
            this.tblLayoutSetups.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutSetups.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tblLayoutSetups.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutSetups.Controls.Add(this.picSetups, 1, 1);
            this.tblLayoutSetups.Controls.Add(this.lblSetups, 1, 2);
            this.tblLayoutSetups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblLayoutSetups.Location = new System.Drawing.Point(0, 0);
            this.tblLayoutSetups.Name = "tblLayoutSetups";
            this.tblLayoutSetups.RowCount = 4;
            this.tblLayoutSetups.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutSetups.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tblLayoutSetups.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tblLayoutSetups.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutSetups.Size = new System.Drawing.Size(286, 144);
            this.tblLayoutSetups.TabIndex = 0;
            // 
            // tblLayoutTools
            // 
            this.tblLayoutTools.ColumnCount = 3;
            this.tblLayoutTools.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutTools.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tblLayoutTools.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutTools.Controls.Add(this.picTools, 1, 1);
            this.tblLayoutTools.Controls.Add(this.lblTools, 1, 2);
            this.tblLayoutTools.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblLayoutTools.Location = new System.Drawing.Point(0, 0);
            this.tblLayoutTools.Name = "tblLayoutTools";
            this.tblLayoutTools.RowCount = 4;
            this.tblLayoutTools.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutTools.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tblLayoutTools.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tblLayoutTools.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutTools.Size = new System.Drawing.Size(286, 144);
            this.tblLayoutTools.TabIndex = 1;
            // 
            // tblLayoutProducts
            // 
            this.tblLayoutProducts.ColumnCount = 3;
            this.tblLayoutProducts.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutProducts.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tblLayoutProducts.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutProducts.Controls.Add(this.lblProducts, 1, 2);
            this.tblLayoutProducts.Controls.Add(this.picProducts, 1, 1);
            this.tblLayoutProducts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblLayoutProducts.Location = new System.Drawing.Point(0, 0);
            this.tblLayoutProducts.Name = "tblLayoutProducts";
            this.tblLayoutProducts.RowCount = 4;
            this.tblLayoutProducts.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutProducts.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tblLayoutProducts.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tblLayoutProducts.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tblLayoutProducts.Size = new System.Drawing.Size(287, 144);
            this.tblLayoutProducts.TabIndex = 2;
            // 
            // Startpage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cmdOpenFlyoutNews);
            this.Controls.Add(this.flyoutPanelNews);
            this.Controls.Add(this.picCongaLogo);
            this.Controls.Add(this.picCongaRings);
            this.Controls.Add(this.tableLayout);
            this.Name = "Startpage";
            this.Size = new System.Drawing.Size(877, 530);
            ((System.ComponentModel.ISupportInitialize)(this.picTypeIcon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picTools.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picProducts.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picCongaLogo.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picCongaRings.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdNews)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tvNews)).EndInit();
            this.pnlHeaderNews.ResumeLayout(false);
            this.pnlHeaderNews.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderNews.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picSetups.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.flyoutPanelNews)).EndInit();
            this.flyoutPanelNews.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.flyoutPanelControlNews)).EndInit();
            this.flyoutPanelControlNews.ResumeLayout(false);
            this.pnlSetups.ResumeLayout(false);
            this.pnlTools.ResumeLayout(false);
            this.pnlProducts.ResumeLayout(false);
            this.tableLayout.ResumeLayout(false);
            this.tblLayoutSetups.ResumeLayout(false);
            this.tblLayoutSetups.PerformLayout();
            this.tblLayoutTools.ResumeLayout(false);
            this.tblLayoutTools.PerformLayout();
            this.tblLayoutProducts.ResumeLayout(false);
            this.tblLayoutProducts.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private DevExpress.XtraEditors.PictureEdit picCongaLogo;
        internal DevExpress.XtraEditors.PictureEdit picCongaRings;
        private DevExpress.Utils.VisualEffects.AdornerUIManager _badgeManager;
        private DevExpress.XtraEditors.PictureEdit picProducts;
        private DevExpress.XtraEditors.LabelControl lblProducts;
        private DevExpress.XtraEditors.LabelControl lblTools;
        private DevExpress.XtraEditors.PictureEdit picTools;
        private DevExpress.XtraGrid.GridControl grdNews;
        private DevExpress.XtraGrid.Views.Tile.TileView tvNews;
        private DevExpress.XtraGrid.Columns.TileViewColumn colTypeIcon;
        private DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit picTypeIcon;
        private DevExpress.XtraGrid.Columns.TileViewColumn colTitle;
        private DevExpress.XtraGrid.Columns.TileViewColumn colVisibleFrom;
        private DevExpress.XtraGrid.Columns.TileViewColumn colText;
        private DevExpress.Utils.VisualEffects.Badge _badgeNews;
        private System.Windows.Forms.Panel pnlHeaderNews;
        private DevExpress.XtraEditors.PictureEdit picHeaderNews;
        private DevExpress.XtraEditors.LabelControl lblHeaderNews;
        private DevExpress.XtraEditors.LabelControl lblSetups;
        private DevExpress.XtraEditors.PictureEdit picSetups;
        private DevExpress.Utils.FlyoutPanel flyoutPanelNews;
        private DevExpress.Utils.FlyoutPanelControl flyoutPanelControlNews;
        private DevExpress.XtraEditors.SimpleButton cmdOpenFlyoutNews;
        private System.Windows.Forms.Panel pnlSetups;
        private System.Windows.Forms.TableLayoutPanel tblLayoutSetups;
        private System.Windows.Forms.Panel pnlTools;
        private System.Windows.Forms.TableLayoutPanel tblLayoutTools;
        private System.Windows.Forms.Panel pnlProducts;
        private System.Windows.Forms.TableLayoutPanel tblLayoutProducts;
        private System.Windows.Forms.TableLayoutPanel tableLayout;
    }
}
