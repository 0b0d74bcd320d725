using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using StringMethods;
using ViewModels;
using WinFormsHelpers;

namespace Produktassistent.Licenses
{
    public class LicensingControl : UserControl
    {        
        public LicensingControl()
        {
            InitializeComponent();
        }

        public void SetBindings(LicensingViewModel vm)
        {
            this.vm = vm ?? throw new ArgumentNullException(nameof(vm));

            // Handle overlay
            vm.PropertyChanged += VM_PropertyChanged;

            // Buttons
            cmdCreateSerialnumbersFile.DataBindings.Add(
                new PropertyBinding(
                    this,
                    nameof(Enabled),
                    vm,
                    nameof(vm.CanCreateSerialnumbersFile)));

            // Serials grid
            grdSerialnumbers.DataBindings.Add(
                new PropertyBinding(
                    this,
                    nameof(grdSerialnumbers.DataSource),
                    vm,
                    nameof(vm.Serials)));

            // Drives grid
            grdDrives.DataBindings.Add(
                new PropertyBinding(
                    this,
                    nameof(grdDrives.DataSource),
                    vm,
                    nameof(vm.Drives)));

            lblLicenseDate.DataBindings.Add(
                new PropertyBinding(this,
                nameof(lblLicenseDate.Text),
                vm,
                "LicenseFrom")
                {
                    FormatString = "dd.MM.yyyy - HH:mm",
                    FormattingEnabled = true
                }
            );

            enumNames = new Services.ServiceFactory().GetEnumNamesService();
        }

        private void VM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (string.Equals(e.PropertyName, nameof(vm.IsBusy)))
            {
                HandleOverlay();
            }
        }

        private void HandleOverlay()
        {
            if (vm.IsBusy)
            {
                this.splashHandle = DevExpress.XtraSplashScreen.SplashScreenManager.ShowOverlayForm(this, new DevExpress.XtraSplashScreen.OverlayWindowOptions(false, false));
            }
            else
            {
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseOverlayForm(splashHandle);
            }
        }

        private void grdViewSerialnumbers_CustomUnboundColumnData(object sender, DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs e)
        {
            var row = (Models.CustomerManagement.Serialnumber)e.Row;

            if (e.Column == colProgram)
            {
                e.Value = enumNames?.GetName(row.GetProgramId(), true);
            }
            else if (e.Column == colMethod)
            {
                e.Value = enumNames?.GetName((HumanResourcesEnums.SerialNetVersionValues)row.Net);
            }
            else if (e.Column == colVersion)
            {
                e.Value = row.GetVersionString();
            }
        }

        private void grdSerialnumbers_DataSourceChanged(object sender, EventArgs e)
        {
            grdViewSerialnumbers.ExpandAllGroups();
        }

        private void cmdCreateSerialnumbersFile_Click(object sender, EventArgs e)
        {
            vm.CreateSerialnumbersFile();
        }

        private void cmdShowLicensing_Click(object sender, EventArgs e)
        {
            var admin = Globals.Settings?.Admin;

            if (admin != null && admin.RunLicenseRefreshAsUser)
            {
                var username = admin.Username;
                var password = Encryption.Decrypt(admin.Password);
                
                Licensing.Protection.ManualLizenzUpdate(
                    false,
                    false,
                    true,
                    username,
                    password
                );
            }
            else
            {
                Licensing.Protection.ManualLizenzUpdate(
                    false,
                    false,
                    true
                );
            }
        }

        private void grdViewDrives_PopupMenuShowing(object sender, PopupMenuShowingEventArgs e)
        {
            var view = sender as GridView;

            if (e.MenuType == GridMenuType.Row)
            {
                var drv = view.GetRow(e.HitInfo.RowHandle) as Drive;
                e.Menu.Items.Clear();

                if (drv != null)
                {
                    e.Menu.Items.Add(new DevExpress.Utils.Menu.DXMenuItem("Systemkey kopieren", OnCopyKeyClick) { Tag = drv});
                }
            }
        }

        void OnCopyKeyClick(object sender, EventArgs e)
        {
            var item = sender as DevExpress.Utils.Menu.DXMenuItem;
            if (item != null && item.Tag != null)
            {
                Clipboard.SetText((item.Tag as Drive).DongleId);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (vm != null)
            {
                // Remove binding
                PropertyBinding.CleanupBindings(this);

                vm.PropertyChanged -= VM_PropertyChanged;
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        LicensingViewModel vm;
        DevExpress.XtraSplashScreen.IOverlaySplashScreenHandle splashHandle;
        ViewModels.Services.IEnumNamesService enumNames;

        #region Benutzeroberflächencode

        private System.ComponentModel.IContainer components = null;
        private DevExpress.XtraEditors.GroupControl grpSerialnumbers;
        private DevExpress.XtraGrid.GridControl grdSerialnumbers;
        private DevExpress.XtraGrid.Views.Grid.GridView grdViewSerialnumbers;
        private GridColumn colProgram;
        private GridColumn colNumber;
        private SimpleButton cmdCreateSerialnumbersFile;
        private SimpleButton cmdShowLicensing;
        private Label lblLicenseDesc;
        private Label lblLicenseDate;
        private GridColumn colVersion;
        private GridColumn colMethod;
        private Panel pnlHeader;
        private PictureEdit picInfo;
        private PictureEdit picHeader;
        private Label lblHeader;
        private PanelControl pnlBtm;
        private PanelControl pnlBg;
        private DevExpress.XtraBars.Navigation.NavigationPane navigationPane;
        private DevExpress.XtraBars.Navigation.NavigationPage navigationPageDrives;
        private DevExpress.XtraGrid.GridControl grdDrives;
        private DevExpress.XtraGrid.Views.Grid.GridView grdViewDrives;
        private DevExpress.XtraGrid.Columns.GridColumn clmDriveName;
        private DevExpress.XtraGrid.Columns.GridColumn clmDriveTitle;
        private DevExpress.XtraGrid.Columns.GridColumn clmDriveDongleId;
        private DevExpress.XtraGrid.Columns.GridColumn clmDriveSize;

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LicensingControl));
            this.grpSerialnumbers = new DevExpress.XtraEditors.GroupControl();
            this.grdSerialnumbers = new DevExpress.XtraGrid.GridControl();
            this.grdViewSerialnumbers = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.colProgram = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colNumber = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colVersion = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colMethod = new DevExpress.XtraGrid.Columns.GridColumn();
            this.cmdCreateSerialnumbersFile = new DevExpress.XtraEditors.SimpleButton();
            this.cmdShowLicensing = new DevExpress.XtraEditors.SimpleButton();
            this.lblLicenseDesc = new System.Windows.Forms.Label();
            this.lblLicenseDate = new System.Windows.Forms.Label();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.picInfo = new DevExpress.XtraEditors.PictureEdit();
            this.picHeader = new DevExpress.XtraEditors.PictureEdit();
            this.lblHeader = new System.Windows.Forms.Label();
            this.pnlBtm = new DevExpress.XtraEditors.PanelControl();
            this.pnlBg = new DevExpress.XtraEditors.PanelControl();
            this.navigationPane = new DevExpress.XtraBars.Navigation.NavigationPane();
            this.navigationPageDrives = new DevExpress.XtraBars.Navigation.NavigationPage();
            this.grdDrives = new DevExpress.XtraGrid.GridControl();
            this.grdViewDrives = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.clmDriveName = new DevExpress.XtraGrid.Columns.GridColumn();
            this.clmDriveTitle = new DevExpress.XtraGrid.Columns.GridColumn();
            this.clmDriveDongleId = new DevExpress.XtraGrid.Columns.GridColumn();
            this.clmDriveSize = new DevExpress.XtraGrid.Columns.GridColumn();
            ((System.ComponentModel.ISupportInitialize)(this.grpSerialnumbers)).BeginInit();
            this.grpSerialnumbers.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdSerialnumbers)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewSerialnumbers)).BeginInit();
            this.pnlHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlBtm)).BeginInit();
            this.pnlBtm.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlBg)).BeginInit();
            this.pnlBg.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.navigationPane)).BeginInit();
            this.navigationPane.SuspendLayout();
            this.navigationPageDrives.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdDrives)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewDrives)).BeginInit();
            this.SuspendLayout();
            // 
            // grpSerialnumbers
            // 
            this.grpSerialnumbers.Controls.Add(this.grdSerialnumbers);
            this.grpSerialnumbers.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpSerialnumbers.Location = new System.Drawing.Point(7, 7);
            this.grpSerialnumbers.Name = "grpSerialnumbers";
            this.grpSerialnumbers.Size = new System.Drawing.Size(290, 397);
            this.grpSerialnumbers.TabIndex = 0;
            this.grpSerialnumbers.Text = "Seriennummern";
            // 
            // grdSerialnumbers
            // 
            this.grdSerialnumbers.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.grdSerialnumbers.Location = new System.Drawing.Point(5, 23);
            this.grdSerialnumbers.MainView = this.grdViewSerialnumbers;
            this.grdSerialnumbers.Name = "grdSerialnumbers";
            this.grdSerialnumbers.Size = new System.Drawing.Size(280, 369);
            this.grdSerialnumbers.TabIndex = 0;
            this.grdSerialnumbers.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grdViewSerialnumbers});
            this.grdSerialnumbers.DataSourceChanged += new System.EventHandler(this.grdSerialnumbers_DataSourceChanged);
            // 
            // grdViewSerialnumbers
            // 
            this.grdViewSerialnumbers.Appearance.FocusedRow.BackColor = System.Drawing.Color.LightBlue;
            this.grdViewSerialnumbers.Appearance.FocusedRow.Options.UseBackColor = true;
            this.grdViewSerialnumbers.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.colProgram,
            this.colNumber,
            this.colVersion,
            this.colMethod});
            this.grdViewSerialnumbers.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus;
            this.grdViewSerialnumbers.GridControl = this.grdSerialnumbers;
            this.grdViewSerialnumbers.GroupCount = 1;
            this.grdViewSerialnumbers.Name = "grdViewSerialnumbers";
            this.grdViewSerialnumbers.OptionsBehavior.Editable = false;
            this.grdViewSerialnumbers.OptionsView.ShowGroupPanel = false;
            this.grdViewSerialnumbers.OptionsView.ShowIndicator = false;
            this.grdViewSerialnumbers.SortInfo.AddRange(new DevExpress.XtraGrid.Columns.GridColumnSortInfo[] {
            new DevExpress.XtraGrid.Columns.GridColumnSortInfo(this.colProgram, DevExpress.Data.ColumnSortOrder.Ascending)});
            this.grdViewSerialnumbers.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.grdViewSerialnumbers_CustomUnboundColumnData);
            // 
            // colProgram
            // 
            this.colProgram.Caption = "Programm";
            this.colProgram.FieldName = "colProgram";
            this.colProgram.Name = "colProgram";
            this.colProgram.OptionsColumn.FixedWidth = true;
            this.colProgram.UnboundType = DevExpress.Data.UnboundColumnType.String;
            this.colProgram.Visible = true;
            this.colProgram.VisibleIndex = 0;
            this.colProgram.Width = 150;
            // 
            // colNumber
            // 
            this.colNumber.Caption = "Seriennummer";
            this.colNumber.FieldName = "Number";
            this.colNumber.Name = "colNumber";
            this.colNumber.Visible = true;
            this.colNumber.VisibleIndex = 0;
            this.colNumber.Width = 462;
            // 
            // colVersion
            // 
            this.colVersion.Caption = "Version";
            this.colVersion.FieldName = "colVersion";
            this.colVersion.Name = "colVersion";
            this.colVersion.OptionsColumn.FixedWidth = true;
            this.colVersion.UnboundType = DevExpress.Data.UnboundColumnType.String;
            this.colVersion.Visible = true;
            this.colVersion.VisibleIndex = 1;
            // 
            // colMethod
            // 
            this.colMethod.Caption = "Methode";
            this.colMethod.FieldName = "colMethod";
            this.colMethod.Name = "colMethod";
            this.colMethod.OptionsColumn.FixedWidth = true;
            this.colMethod.UnboundType = DevExpress.Data.UnboundColumnType.String;
            this.colMethod.Visible = true;
            this.colMethod.VisibleIndex = 2;
            this.colMethod.Width = 120;
            // 
            // cmdCreateSerialnumbersFile
            // 
            this.cmdCreateSerialnumbersFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdCreateSerialnumbersFile.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("cmdCreateSerialnumbersFile.ImageOptions.SvgImage")));
            this.cmdCreateSerialnumbersFile.ImageOptions.SvgImageSize = new System.Drawing.Size(16, 16);
            this.cmdCreateSerialnumbersFile.Location = new System.Drawing.Point(439, 4);
            this.cmdCreateSerialnumbersFile.Name = "cmdCreateSerialnumbersFile";
            this.cmdCreateSerialnumbersFile.Size = new System.Drawing.Size(186, 23);
            this.cmdCreateSerialnumbersFile.TabIndex = 1;
            this.cmdCreateSerialnumbersFile.Text = "Seriennummern Datei erzeugen";
            this.cmdCreateSerialnumbersFile.Click += new System.EventHandler(this.cmdCreateSerialnumbersFile_Click);
            // 
            // cmdShowLicensing
            // 
            this.cmdShowLicensing.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdShowLicensing.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("cmdShowLicensing.ImageOptions.SvgImage")));
            this.cmdShowLicensing.ImageOptions.SvgImageSize = new System.Drawing.Size(16, 16);
            this.cmdShowLicensing.Location = new System.Drawing.Point(304, 4);
            this.cmdShowLicensing.Name = "cmdShowLicensing";
            this.cmdShowLicensing.Size = new System.Drawing.Size(129, 23);
            this.cmdShowLicensing.TabIndex = 2;
            this.cmdShowLicensing.Text = "Lizenz aktualisieren";
            this.cmdShowLicensing.Click += new System.EventHandler(this.cmdShowLicensing_Click);
            // 
            // lblLicenseDesc
            // 
            this.lblLicenseDesc.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblLicenseDesc.AutoSize = true;
            this.lblLicenseDesc.Location = new System.Drawing.Point(5, 9);
            this.lblLicenseDesc.Name = "lblLicenseDesc";
            this.lblLicenseDesc.Size = new System.Drawing.Size(71, 13);
            this.lblLicenseDesc.TabIndex = 3;
            this.lblLicenseDesc.Text = "Lizenz Stand:";
            // 
            // lblLicenseDate
            // 
            this.lblLicenseDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblLicenseDate.AutoSize = true;
            this.lblLicenseDate.Location = new System.Drawing.Point(82, 9);
            this.lblLicenseDate.Name = "lblLicenseDate";
            this.lblLicenseDate.Size = new System.Drawing.Size(101, 13);
            this.lblLicenseDate.TabIndex = 4;
            this.lblLicenseDate.Text = "02.12.2018 - 14:57";
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.Silver;
            this.pnlHeader.Controls.Add(this.picInfo);
            this.pnlHeader.Controls.Add(this.picHeader);
            this.pnlHeader.Controls.Add(this.lblHeader);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(0, 0);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(630, 32);
            this.pnlHeader.TabIndex = 22;
            // 
            // picInfo
            // 
            this.picInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.picInfo.EditValue = ((object)(resources.GetObject("picInfo.EditValue")));
            this.picInfo.Location = new System.Drawing.Point(603, 3);
            this.picInfo.Name = "picInfo";
            this.picInfo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picInfo.Properties.Appearance.Options.UseBackColor = true;
            this.picInfo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picInfo.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picInfo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picInfo.Size = new System.Drawing.Size(24, 24);
            this.picInfo.TabIndex = 22;
            this.picInfo.ToolTip = "Hier können Sie Ihre Seriennummern einsehen, eine Seriennummern-Datei erzeugen un" +
    "d die lokale Lizenz aktualisieren.";
            this.picInfo.Visible = false;
            // 
            // picHeader
            // 
            this.picHeader.EditValue = global::Produktassistent.Properties.Resources.LogIn_Codes;
            this.picHeader.Location = new System.Drawing.Point(3, 4);
            this.picHeader.Name = "picHeader";
            this.picHeader.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picHeader.Properties.Appearance.Options.UseBackColor = true;
            this.picHeader.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picHeader.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picHeader.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picHeader.Size = new System.Drawing.Size(24, 24);
            this.picHeader.TabIndex = 24;
            // 
            // lblHeader
            // 
            this.lblHeader.AutoSize = true;
            this.lblHeader.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblHeader.Location = new System.Drawing.Point(33, 4);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new System.Drawing.Size(114, 23);
            this.lblHeader.TabIndex = 0;
            this.lblHeader.Text = "Lizensierung";
            // 
            // pnlBtm
            // 
            this.pnlBtm.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlBtm.Controls.Add(this.lblLicenseDesc);
            this.pnlBtm.Controls.Add(this.lblLicenseDate);
            this.pnlBtm.Controls.Add(this.cmdShowLicensing);
            this.pnlBtm.Controls.Add(this.cmdCreateSerialnumbersFile);
            this.pnlBtm.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBtm.Location = new System.Drawing.Point(0, 443);
            this.pnlBtm.Name = "pnlBtm";
            this.pnlBtm.Size = new System.Drawing.Size(630, 31);
            this.pnlBtm.TabIndex = 1;
            // 
            // pnlBg
            // 
            this.pnlBg.Controls.Add(this.grpSerialnumbers);
            this.pnlBg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBg.Location = new System.Drawing.Point(0, 32);
            this.pnlBg.Name = "pnlBg";
            this.pnlBg.Padding = new System.Windows.Forms.Padding(5);
            this.pnlBg.Size = new System.Drawing.Size(304, 411);
            this.pnlBg.TabIndex = 23;
            // 
            // navigationPane
            // 
            this.navigationPane.Controls.Add(this.navigationPageDrives);
            this.navigationPane.Dock = System.Windows.Forms.DockStyle.Right;
            this.navigationPane.Location = new System.Drawing.Point(304, 32);
            this.navigationPane.Name = "navigationPane";
            this.navigationPane.Pages.AddRange(new DevExpress.XtraBars.Navigation.NavigationPageBase[] {
            this.navigationPageDrives});
            this.navigationPane.RegularSize = new System.Drawing.Size(326, 411);
            this.navigationPane.SelectedPage = this.navigationPageDrives;
            this.navigationPane.Size = new System.Drawing.Size(326, 411);
            this.navigationPane.State = DevExpress.XtraBars.Navigation.NavigationPaneState.Expanded;
            this.navigationPane.TabIndex = 24;
            this.navigationPane.Text = "navigationPane1";
            // 
            // navigationPageDrives
            // 
            this.navigationPageDrives.BackgroundPadding = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.navigationPageDrives.Caption = "Laufwerksnummern";
            this.navigationPageDrives.Controls.Add(this.grdDrives);
            this.navigationPageDrives.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("navigationPageDrives.ImageOptions.Image")));
            this.navigationPageDrives.Name = "navigationPageDrives";
            this.navigationPageDrives.Size = new System.Drawing.Size(268, 370);
            // 
            // grdDrives
            // 
            this.grdDrives.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdDrives.Location = new System.Drawing.Point(0, 0);
            this.grdDrives.MainView = this.grdViewDrives;
            this.grdDrives.Name = "grdDrives";
            this.grdDrives.Size = new System.Drawing.Size(268, 370);
            this.grdDrives.TabIndex = 0;
            this.grdDrives.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grdViewDrives});
            // 
            // grdViewDrives
            // 
            this.grdViewDrives.Appearance.FocusedCell.BackColor = System.Drawing.Color.SkyBlue;
            this.grdViewDrives.Appearance.FocusedCell.Options.UseBackColor = true;
            this.grdViewDrives.Appearance.FocusedRow.BackColor = System.Drawing.Color.SkyBlue;
            this.grdViewDrives.Appearance.FocusedRow.Options.UseBackColor = true;
            this.grdViewDrives.Appearance.HideSelectionRow.BackColor = System.Drawing.Color.SkyBlue;
            this.grdViewDrives.Appearance.HideSelectionRow.Options.UseBackColor = true;
            this.grdViewDrives.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.clmDriveName,
            this.clmDriveTitle,
            this.clmDriveDongleId,
            this.clmDriveSize});
            this.grdViewDrives.GridControl = this.grdDrives;
            this.grdViewDrives.Name = "grdViewDrives";
            this.grdViewDrives.OptionsView.ShowGroupPanel = false;
            this.grdViewDrives.OptionsView.ShowIndicator = false;
            this.grdViewDrives.PopupMenuShowing += new DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventHandler(this.grdViewDrives_PopupMenuShowing);
            // 
            // clmDriveName
            // 
            this.clmDriveName.Caption = "Laufwerk";
            this.clmDriveName.FieldName = "Name";
            this.clmDriveName.Name = "clmDriveName";
            this.clmDriveName.OptionsColumn.AllowEdit = false;
            this.clmDriveName.OptionsColumn.FixedWidth = true;
            this.clmDriveName.Visible = true;
            this.clmDriveName.VisibleIndex = 0;
            this.clmDriveName.Width = 41;
            // 
            // clmDriveTitle
            // 
            this.clmDriveTitle.Caption = "Bezeichnung";
            this.clmDriveTitle.FieldName = "VolumeName";
            this.clmDriveTitle.Name = "clmDriveTitle";
            this.clmDriveTitle.OptionsColumn.AllowEdit = false;
            this.clmDriveTitle.Visible = true;
            this.clmDriveTitle.VisibleIndex = 1;
            this.clmDriveTitle.Width = 73;
            // 
            // clmDriveDongleId
            // 
            this.clmDriveDongleId.AppearanceCell.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.clmDriveDongleId.AppearanceCell.Options.UseFont = true;
            this.clmDriveDongleId.Caption = "Systemkey";
            this.clmDriveDongleId.FieldName = "DongleId";
            this.clmDriveDongleId.Name = "clmDriveDongleId";
            this.clmDriveDongleId.OptionsColumn.AllowEdit = false;
            this.clmDriveDongleId.Visible = true;
            this.clmDriveDongleId.VisibleIndex = 2;
            this.clmDriveDongleId.Width = 81;
            // 
            // clmDriveSize
            // 
            this.clmDriveSize.Caption = "Größe";
            this.clmDriveSize.FieldName = "Size";
            this.clmDriveSize.Name = "clmDriveSize";
            this.clmDriveSize.OptionsColumn.AllowEdit = false;
            this.clmDriveSize.Visible = true;
            this.clmDriveSize.VisibleIndex = 3;
            this.clmDriveSize.Width = 71;
            // 
            // LicensingControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlBg);
            this.Controls.Add(this.navigationPane);
            this.Controls.Add(this.pnlHeader);
            this.Controls.Add(this.pnlBtm);
            this.Name = "LicensingControl";
            this.Size = new System.Drawing.Size(630, 474);
            ((System.ComponentModel.ISupportInitialize)(this.grpSerialnumbers)).EndInit();
            this.grpSerialnumbers.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdSerialnumbers)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewSerialnumbers)).EndInit();
            this.pnlHeader.ResumeLayout(false);
            this.pnlHeader.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlBtm)).EndInit();
            this.pnlBtm.ResumeLayout(false);
            this.pnlBtm.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlBg)).EndInit();
            this.pnlBg.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.navigationPane)).EndInit();
            this.navigationPane.ResumeLayout(false);
            this.navigationPageDrives.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdDrives)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewDrives)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #endregion
    }
}
