using System.Windows.Forms;
using DevExpress.Utils.Behaviors;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Tile;
using DevExpress.XtraWaitForm;

namespace Produktassistent.Controls
{
    partial class SetupsPage
    {
        #region Vom Komponenten-Designer generierter Code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition1 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition2 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition3 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition4 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableColumnDefinition tableColumnDefinition5 = new DevExpress.XtraEditors.TableLayout.TableColumnDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition1 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition2 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition3 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition4 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition5 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmColorElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmIconElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmNameElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmInstallStateElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmTextElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmInstallationStateElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmDownloadBarElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmDownloadPercentElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmAvailableElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmAvailableVersionElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmDownloadedElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmDownloadedVersionElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmInstalledElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement elmInstalledVersionElement = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            this.pnlBg = new System.Windows.Forms.Panel();
            this.grdSetups = new GridControl();
            this.ctxSetups = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.ctxSetupsDownload = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxSetupsInstall = new System.Windows.Forms.ToolStripMenuItem();
            this.tvSetups = new TileView();
            this.colSetupName = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupText = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupStateName = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupTypeName = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupInstallationState = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupIcon = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupAvailableVersion = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupInstalledVersion = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupFileVersion = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.colSetupDownloadPercent = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.picSetupIcon = new RepositoryItemPictureEdit();
            this.prgDownloadProgress = new RepositoryItemProgressBar();
            this.tileFilters = new TileControl();
            this.tileGroupStates = new TileGroup();
            this.tileGroupTypes = new TileGroup();
            this.rdFilters = new RadioGroup();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.picHeader = new PictureEdit();
            this.lblHeader = new System.Windows.Forms.Label();
            this.cmdReload = new SimpleButton();
            this.lblGroupOptions = new System.Windows.Forms.Label();
            this.cmbGroupings = new System.Windows.Forms.ComboBox();
            this.picInfo = new PictureEdit();
            this.navPaneRight = new NavigationPane();
            this.navPageSetupDetails = new NavigationPage();
            this.pnlBgSetupDetails = new System.Windows.Forms.Panel();
            this.lblSetupName = new LabelControl();
            this.picInternetSource = new PictureEdit();
            this.lblSetupSourceUri = new LabelControl();
            this.picLocalFile = new PictureEdit();
            this.lblSetupLocalFile = new LabelControl();
            this.cmdDownloadSetup = new SimpleButton();
            this.cmdRunSetup = new SimpleButton();
            this.prgIsDownloadingSetup = new ProgressPanel();
            this.behaviorManager1 = new BehaviorManager(this.components);
            this.pnlBg.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdSetups)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tvSetups)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picSetupIcon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.prgDownloadProgress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.navPaneRight)).BeginInit();
            this.navPaneRight.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBg
            // 
            this.pnlBg.Controls.Add(this.grdSetups);
            this.pnlBg.Controls.Add(this.rdFilters);
            this.pnlBg.Controls.Add(this.tileFilters);
            this.pnlBg.Controls.Add(this.pnlHeader);
            this.pnlBg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBg.Name = "pnlBg";
            this.pnlBg.TabIndex = 0;
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.Silver;
            this.pnlHeader.Controls.Add(this.picHeader);
            this.pnlHeader.Controls.Add(this.lblHeader);
            this.pnlHeader.Controls.Add(this.cmdReload);
            this.pnlHeader.Controls.Add(this.lblGroupOptions);
            this.pnlHeader.Controls.Add(this.cmbGroupings);
            this.pnlHeader.Controls.Add(this.picInfo);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(774, 32);
            this.pnlHeader.TabIndex = 0;
            // 
            // picHeader
            // 
            this.picHeader.EditValue = global::Produktassistent.Properties.Resources.select_all_cloud_24px;
            this.picHeader.Location = new System.Drawing.Point(3, 4);
            this.picHeader.Name = "picHeader";
            this.picHeader.Size = new System.Drawing.Size(24, 24);
            // 
            // lblHeader
            // 
            this.lblHeader.AutoSize = true;
            this.lblHeader.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblHeader.Location = new System.Drawing.Point(33, 4);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Text = "Setups";
            // 
            // cmdReload
            // 
            this.cmdReload.ImageOptions.Image = global::Produktassistent.Properties.Resources.registry_editor_cloud_24px;
            this.cmdReload.Location = new System.Drawing.Point(120, 2);
            this.cmdReload.Name = "cmdReload";
            this.cmdReload.Size = new System.Drawing.Size(110, 28);
            this.cmdReload.Text = "Neu laden";
            this.cmdReload.Click += new System.EventHandler(this.cmdReload_Click);
            // 
            // lblGroupOptions
            // 
            this.lblGroupOptions.AutoSize = true;
            this.lblGroupOptions.Location = new System.Drawing.Point(250, 9);
            this.lblGroupOptions.Name = "lblGroupOptions";
            this.lblGroupOptions.Text = "Gruppieren nach";
            // 
            // cmbGroupings
            // 
            this.cmbGroupings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbGroupings.Location = new System.Drawing.Point(350, 5);
            this.cmbGroupings.Name = "cmbGroupings";
            this.cmbGroupings.Size = new System.Drawing.Size(120, 21);
            this.cmbGroupings.SelectedValueChanged += new System.EventHandler(this.cmbGroupings_SelectedValueChanged);
            // 
            // picInfo
            // 
            this.picInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.picInfo.EditValue = global::Produktassistent.Properties.Resources.info_24;
            this.picInfo.Location = new System.Drawing.Point(747, 4);
            this.picInfo.Name = "picInfo";
            this.picInfo.Size = new System.Drawing.Size(24, 24);
            this.picInfo.ToolTip = "Hier finden Sie die Setups, die für Sie bereitstehen.\r\nSie können sie herunterladen und installieren.";
            // 
            // tileFilters
            // 
            this.tileFilters.Dock = System.Windows.Forms.DockStyle.Top;
            this.tileFilters.Groups.Add(this.tileGroupStates);
            this.tileFilters.Groups.Add(this.tileGroupTypes);
            this.tileFilters.ItemSize = 60;
            this.tileFilters.Name = "tileFilters";
            this.tileFilters.ShowGroupText = true;
            this.tileFilters.Size = new System.Drawing.Size(774, 96);
            this.tileFilters.TabIndex = 1;
            this.tileFilters.ItemClick += new TileItemClickEventHandler(this.tileFilters_ItemClick);
            // 
            // tileGroupStates
            // 
            this.tileGroupStates.Name = "tileGroupStates";
            this.tileGroupStates.Text = "Status";
            // 
            // tileGroupTypes
            // 
            this.tileGroupTypes.Name = "tileGroupTypes";
            this.tileGroupTypes.Text = "Typ";
            // 
            // rdFilters
            // 
            this.rdFilters.Dock = System.Windows.Forms.DockStyle.Top;
            this.rdFilters.Name = "rdFilters";
            this.rdFilters.Size = new System.Drawing.Size(774, 24);
            this.rdFilters.TabIndex = 2;
            // 
            // grdSetups
            // 
            this.grdSetups.ContextMenuStrip = this.ctxSetups;
            this.grdSetups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdSetups.MainView = this.tvSetups;
            this.grdSetups.Name = "grdSetups";
            this.grdSetups.RepositoryItems.AddRange(new RepositoryItem[] {
            this.picSetupIcon,
            this.prgDownloadProgress});
            this.grdSetups.TabIndex = 3;
            this.grdSetups.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.tvSetups});
            // 
            // ctxSetups
            // 
            this.ctxSetups.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ctxSetupsDownload,
            this.ctxSetupsInstall});
            this.ctxSetups.Name = "ctxSetups";
            this.ctxSetups.Opening += new System.ComponentModel.CancelEventHandler(this.ctxSetups_Opening);
            // 
            // ctxSetupsDownload
            // 
            this.ctxSetupsDownload.Image = global::Produktassistent.Properties.Resources.button_download_24px;
            this.ctxSetupsDownload.Name = "ctxSetupsDownload";
            this.ctxSetupsDownload.Text = "Herunterladen";
            this.ctxSetupsDownload.Click += new System.EventHandler(this.ctxSetupsDownload_Click);
            // 
            // ctxSetupsInstall
            // 
            this.ctxSetupsInstall.Image = global::Produktassistent.Properties.Resources.button_ok_24px;
            this.ctxSetupsInstall.Name = "ctxSetupsInstall";
            this.ctxSetupsInstall.Text = "Installieren";
            this.ctxSetupsInstall.Click += new System.EventHandler(this.ctxSetupsInstall_Click);
            // 
            // tvSetups
            // 
            this.tvSetups.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.colSetupName,
            this.colSetupText,
            this.colSetupStateName,
            this.colSetupTypeName,
            this.colSetupInstallationState,
            this.colSetupIcon,
            this.colSetupAvailableVersion,
            this.colSetupInstalledVersion,
            this.colSetupFileVersion,
            this.colSetupDownloadPercent});
            this.tvSetups.ColumnSet.GroupColumn = this.colSetupTypeName;
            this.tvSetups.GridControl = this.grdSetups;
            this.tvSetups.Name = "tvSetups";
            this.tvSetups.OptionsBehavior.Editable = false;
            this.tvSetups.OptionsTiles.ItemSize = new System.Drawing.Size(400, 124);
            this.tvSetups.OptionsTiles.Padding = new System.Windows.Forms.Padding(12);
            tableColumnDefinition1.Length.Value = 6D;
            this.tvSetups.TileColumns.Add(tableColumnDefinition1);
            tableColumnDefinition2.Length.Value = 40D;
            this.tvSetups.TileColumns.Add(tableColumnDefinition2);
            tableColumnDefinition3.Length.Value = 150D;
            this.tvSetups.TileColumns.Add(tableColumnDefinition3);
            tableColumnDefinition4.Length.Value = 110D;
            this.tvSetups.TileColumns.Add(tableColumnDefinition4);
            tableColumnDefinition5.Length.Value = 90D;
            this.tvSetups.TileColumns.Add(tableColumnDefinition5);
            tableRowDefinition1.Length.Value = 26D;
            this.tvSetups.TileRows.Add(tableRowDefinition1);
            tableRowDefinition2.Length.Value = 34D;
            this.tvSetups.TileRows.Add(tableRowDefinition2);
            tableRowDefinition3.Length.Value = 20D;
            this.tvSetups.TileRows.Add(tableRowDefinition3);
            tableRowDefinition4.Length.Value = 20D;
            this.tvSetups.TileRows.Add(tableRowDefinition4);
            tableRowDefinition5.Length.Value = 20D;
            this.tvSetups.TileRows.Add(tableRowDefinition5);
            elmColorElement.Name = "elmColor";
            elmColorElement.Text = "";
            elmColorElement.RowSpan = 5;
            this.tvSetups.TileTemplate.Add(elmColorElement);
            elmIconElement.Name = "elmIcon";
            elmIconElement.Column = this.colSetupIcon;
            elmIconElement.ColumnIndex = 1;
            elmIconElement.RowSpan = 2;
            elmIconElement.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            elmIconElement.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.ZoomInside;
            this.tvSetups.TileTemplate.Add(elmIconElement);
            elmNameElement.Name = "elmName";
            elmNameElement.Column = this.colSetupName;
            elmNameElement.ColumnIndex = 2;
            elmNameElement.ColumnSpan = 2;
            elmNameElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleLeft;
            elmNameElement.Appearance.Normal.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold);
            elmNameElement.Appearance.Normal.Options.UseFont = true;
            this.tvSetups.TileTemplate.Add(elmNameElement);
            elmInstallStateElement.Name = "elmInstallState";
            elmInstallStateElement.Text = "";
            elmInstallStateElement.ColumnIndex = 4;
            elmInstallStateElement.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            elmInstallStateElement.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.ZoomInside;
            this.tvSetups.TileTemplate.Add(elmInstallStateElement);
            elmTextElement.Name = "elmText";
            elmTextElement.Column = this.colSetupText;
            elmTextElement.ColumnIndex = 2;
            elmTextElement.RowIndex = 1;
            elmTextElement.ColumnSpan = 3;
            elmTextElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.TopLeft;
            this.tvSetups.TileTemplate.Add(elmTextElement);
            elmInstallationStateElement.Name = "elmInstallationState";
            elmInstallationStateElement.Column = this.colSetupInstallationState;
            elmInstallationStateElement.ColumnIndex = 1;
            elmInstallationStateElement.RowIndex = 2;
            elmInstallationStateElement.ColumnSpan = 2;
            elmInstallationStateElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleLeft;
            this.tvSetups.TileTemplate.Add(elmInstallationStateElement);
            elmDownloadBarElement.Name = "elmDownloadBar";
            elmDownloadBarElement.Text = "";
            elmDownloadBarElement.ColumnIndex = 1;
            elmDownloadBarElement.RowIndex = 3;
            elmDownloadBarElement.ColumnSpan = 2;
            elmDownloadBarElement.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            elmDownloadBarElement.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.ZoomInside;
            this.tvSetups.TileTemplate.Add(elmDownloadBarElement);
            elmDownloadPercentElement.Name = "elmDownloadPercent";
            elmDownloadPercentElement.Column = this.colSetupDownloadPercent;
            elmDownloadPercentElement.ColumnIndex = 1;
            elmDownloadPercentElement.RowIndex = 4;
            elmDownloadPercentElement.ColumnSpan = 2;
            elmDownloadPercentElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            this.tvSetups.TileTemplate.Add(elmDownloadPercentElement);
            elmAvailableElement.Name = "elmAvailable";
            elmAvailableElement.Text = "Verfügbar:";
            elmAvailableElement.ColumnIndex = 3;
            elmAvailableElement.RowIndex = 2;
            elmAvailableElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleRight;
            this.tvSetups.TileTemplate.Add(elmAvailableElement);
            elmAvailableVersionElement.Name = "elmAvailableVersion";
            elmAvailableVersionElement.Column = this.colSetupAvailableVersion;
            elmAvailableVersionElement.ColumnIndex = 4;
            elmAvailableVersionElement.RowIndex = 2;
            elmAvailableVersionElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleLeft;
            this.tvSetups.TileTemplate.Add(elmAvailableVersionElement);
            elmDownloadedElement.Name = "elmDownloaded";
            elmDownloadedElement.Text = "Heruntergeladen:";
            elmDownloadedElement.ColumnIndex = 3;
            elmDownloadedElement.RowIndex = 3;
            elmDownloadedElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleRight;
            this.tvSetups.TileTemplate.Add(elmDownloadedElement);
            elmDownloadedVersionElement.Name = "elmDownloadedVersion";
            elmDownloadedVersionElement.Column = this.colSetupFileVersion;
            elmDownloadedVersionElement.ColumnIndex = 4;
            elmDownloadedVersionElement.RowIndex = 3;
            elmDownloadedVersionElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleLeft;
            this.tvSetups.TileTemplate.Add(elmDownloadedVersionElement);
            elmInstalledElement.Name = "elmInstalled";
            elmInstalledElement.Text = "Installiert:";
            elmInstalledElement.ColumnIndex = 3;
            elmInstalledElement.RowIndex = 4;
            elmInstalledElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleRight;
            this.tvSetups.TileTemplate.Add(elmInstalledElement);
            elmInstalledVersionElement.Name = "elmInstalledVersion";
            elmInstalledVersionElement.Column = this.colSetupInstalledVersion;
            elmInstalledVersionElement.ColumnIndex = 4;
            elmInstalledVersionElement.RowIndex = 4;
            elmInstalledVersionElement.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleLeft;
            this.tvSetups.TileTemplate.Add(elmInstalledVersionElement);
            this.tvSetups.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.tvSetups_CustomUnboundColumnData);
            this.tvSetups.ItemCustomize += new TileViewItemCustomizeEventHandler(this.tvSetups_ItemCustomize);
            this.tvSetups.ItemClick += new TileViewItemClickEventHandler(this.tvSetups_ItemClick);
            this.tvSetups.FocusedRowObjectChanged += new DevExpress.XtraGrid.Views.Base.FocusedRowObjectChangedEventHandler(this.tvSetups_FocusedRowObjectChanged);
            // 
            // colSetupName
            // 
            this.colSetupName.Caption = "Name";
            this.colSetupName.FieldName = "Name";
            this.colSetupName.Name = "colSetupName";
            this.colSetupName.Visible = true;
            // 
            // colSetupText
            // 
            this.colSetupText.Caption = "Beschreibung";
            this.colSetupText.FieldName = "Text";
            this.colSetupText.Name = "colSetupText";
            this.colSetupText.Visible = true;
            // 
            // colSetupStateName
            // 
            this.colSetupStateName.Caption = "Status";
            this.colSetupStateName.FieldName = "StateName";
            this.colSetupStateName.Name = "colSetupStateName";
            this.colSetupStateName.Visible = true;
            // 
            // colSetupTypeName
            // 
            this.colSetupTypeName.Caption = "Typ";
            this.colSetupTypeName.FieldName = "TypeName";
            this.colSetupTypeName.Name = "colSetupTypeName";
            this.colSetupTypeName.Visible = true;
            // 
            // colSetupInstallationState
            // 
            this.colSetupInstallationState.Caption = "Installation";
            this.colSetupInstallationState.FieldName = "colSetupInstallationState";
            this.colSetupInstallationState.Name = "colSetupInstallationState";
            this.colSetupInstallationState.UnboundType = DevExpress.Data.UnboundColumnType.String;
            this.colSetupInstallationState.Visible = true;
            // 
            // colSetupIcon
            // 
            this.colSetupIcon.Caption = "Symbol";
            this.colSetupIcon.FieldName = "Icon";
            this.colSetupIcon.Name = "colSetupIcon";
            this.colSetupIcon.ColumnEdit = this.picSetupIcon;
            this.colSetupIcon.Visible = true;
            // 
            // colSetupAvailableVersion
            // 
            this.colSetupAvailableVersion.Caption = "Verfügbar";
            this.colSetupAvailableVersion.FieldName = "AvailableVersion";
            this.colSetupAvailableVersion.Name = "colSetupAvailableVersion";
            this.colSetupAvailableVersion.Visible = true;
            // 
            // colSetupInstalledVersion
            // 
            this.colSetupInstalledVersion.Caption = "Installiert";
            this.colSetupInstalledVersion.FieldName = "InstalledVersion";
            this.colSetupInstalledVersion.Name = "colSetupInstalledVersion";
            this.colSetupInstalledVersion.Visible = true;
            // 
            // colSetupFileVersion
            // 
            this.colSetupFileVersion.Caption = "Heruntergeladen";
            this.colSetupFileVersion.FieldName = "SetupVersion";
            this.colSetupFileVersion.Name = "colSetupFileVersion";
            this.colSetupFileVersion.Visible = true;
            // 
            // colSetupDownloadPercent
            // 
            this.colSetupDownloadPercent.Caption = "Download";
            this.colSetupDownloadPercent.FieldName = "DownloadPercent";
            this.colSetupDownloadPercent.Name = "colSetupDownloadPercent";
            this.colSetupDownloadPercent.ColumnEdit = this.prgDownloadProgress;
            this.colSetupDownloadPercent.Visible = true;
            // 
            // picSetupIcon
            // 
            this.picSetupIcon.Name = "picSetupIcon";
            this.picSetupIcon.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            // 
            // prgDownloadProgress
            // 
            this.prgDownloadProgress.Name = "prgDownloadProgress";
            // 
            // navPaneRight
            // 
            this.navPaneRight.Controls.Add(this.navPageSetupDetails);
            this.navPaneRight.Dock = System.Windows.Forms.DockStyle.Right;
            this.navPaneRight.Name = "navPaneRight";
            this.navPaneRight.Pages.AddRange(new NavigationPageBase[] {
            this.navPageSetupDetails});
            this.navPaneRight.RegularSize = new System.Drawing.Size(320, 514);
            this.navPaneRight.SelectedPage = this.navPageSetupDetails;
            this.navPaneRight.Size = new System.Drawing.Size(320, 514);
            this.navPaneRight.TabIndex = 1;
            this.navPaneRight.StateChanged += new StateChangedEventHandler(this.navPaneRight_StateChanged);
            this.navPaneRight.SelectedPageChanged += new SelectedPageChangedEventHandler(this.navPaneRight_SelectedPageChanged);
            // 
            // navPageSetupDetails
            // 
            this.navPageSetupDetails.Caption = "Details";
            this.navPageSetupDetails.Controls.Add(this.pnlBgSetupDetails);
            this.navPageSetupDetails.Name = "navPageSetupDetails";
            // 
            // pnlBgSetupDetails
            // 
            this.pnlBgSetupDetails.Controls.Add(this.lblSetupName);
            this.pnlBgSetupDetails.Controls.Add(this.picInternetSource);
            this.pnlBgSetupDetails.Controls.Add(this.lblSetupSourceUri);
            this.pnlBgSetupDetails.Controls.Add(this.picLocalFile);
            this.pnlBgSetupDetails.Controls.Add(this.lblSetupLocalFile);
            this.pnlBgSetupDetails.Controls.Add(this.cmdDownloadSetup);
            this.pnlBgSetupDetails.Controls.Add(this.cmdRunSetup);
            this.pnlBgSetupDetails.Controls.Add(this.prgIsDownloadingSetup);
            this.pnlBgSetupDetails.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBgSetupDetails.Name = "pnlBgSetupDetails";
            // 
            // lblSetupName
            // 
            this.lblSetupName.Appearance.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblSetupName.Appearance.Options.UseFont = true;
            this.lblSetupName.Location = new System.Drawing.Point(6, 6);
            this.lblSetupName.Name = "lblSetupName";
            this.lblSetupName.Text = "Setup";
            // 
            // picInternetSource
            // 
            this.picInternetSource.EditValue = global::Produktassistent.Properties.Resources.Internet_16;
            this.picInternetSource.Location = new System.Drawing.Point(6, 40);
            this.picInternetSource.Name = "picInternetSource";
            this.picInternetSource.Size = new System.Drawing.Size(16, 16);
            // 
            // lblSetupSourceUri
            // 
            this.lblSetupSourceUri.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblSetupSourceUri.Location = new System.Drawing.Point(28, 40);
            this.lblSetupSourceUri.Name = "lblSetupSourceUri";
            this.lblSetupSourceUri.Click += new System.EventHandler(this.lblSetupSourceUri_Click);
            // 
            // picLocalFile
            // 
            this.picLocalFile.EditValue = global::Produktassistent.Properties.Resources.folder_open;
            this.picLocalFile.Location = new System.Drawing.Point(6, 64);
            this.picLocalFile.Name = "picLocalFile";
            this.picLocalFile.Size = new System.Drawing.Size(16, 16);
            // 
            // lblSetupLocalFile
            // 
            this.lblSetupLocalFile.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblSetupLocalFile.Location = new System.Drawing.Point(28, 64);
            this.lblSetupLocalFile.Name = "lblSetupLocalFile";
            this.lblSetupLocalFile.Click += new System.EventHandler(this.lblSetupLocalFile_Click);
            // 
            // cmdDownloadSetup
            // 
            this.cmdDownloadSetup.ImageOptions.Image = global::Produktassistent.Properties.Resources.button_download_24px;
            this.cmdDownloadSetup.Location = new System.Drawing.Point(6, 96);
            this.cmdDownloadSetup.Name = "cmdDownloadSetup";
            this.cmdDownloadSetup.Size = new System.Drawing.Size(130, 32);
            this.cmdDownloadSetup.Text = "Herunterladen";
            this.cmdDownloadSetup.Click += new System.EventHandler(this.cmdDownloadSetup_Click);
            // 
            // cmdRunSetup
            // 
            this.cmdRunSetup.ImageOptions.Image = global::Produktassistent.Properties.Resources.button_ok_24px;
            this.cmdRunSetup.Location = new System.Drawing.Point(142, 96);
            this.cmdRunSetup.Name = "cmdRunSetup";
            this.cmdRunSetup.Size = new System.Drawing.Size(130, 32);
            this.cmdRunSetup.Text = "Installieren";
            this.cmdRunSetup.Click += new System.EventHandler(this.cmdRunSetup_Click);
            // 
            // prgIsDownloadingSetup
            // 
            this.prgIsDownloadingSetup.Caption = "Download";
            this.prgIsDownloadingSetup.Description = "Das Setup wird heruntergeladen …";
            this.prgIsDownloadingSetup.Location = new System.Drawing.Point(6, 140);
            this.prgIsDownloadingSetup.Name = "prgIsDownloadingSetup";
            this.prgIsDownloadingSetup.Size = new System.Drawing.Size(266, 50);
            this.prgIsDownloadingSetup.Visible = false;
            // 
            // SetupsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlBg);
            this.Controls.Add(this.navPaneRight);
            this.Name = "SetupsPage";
            this.Size = new System.Drawing.Size(1094, 514);
            this.pnlBg.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdSetups)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tvSetups)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picSetupIcon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.prgDownloadProgress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.navPaneRight)).EndInit();
            this.navPaneRight.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
