namespace Produktassistent.Controls
{
    partial class DatabaseToolsPage
    {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            DevExpress.XtraEditors.Controls.EditorButtonImageOptions editorButtonImageOptions3 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DatabaseToolsPage));
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject1 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject2 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject3 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject4 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.XtraEditors.Controls.EditorButtonImageOptions editorButtonImageOptions4 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject5 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject6 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject7 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject8 = new DevExpress.Utils.SerializableAppearanceObject();
            this.grpDatabase = new DevExpress.XtraEditors.GroupControl();
            this.txtPassword = new DevExpress.XtraEditors.ButtonEdit();
            this.lblPassword = new DevExpress.XtraEditors.LabelControl();
            this.picPassword = new DevExpress.XtraEditors.PictureEdit();
            this.txtUser = new DevExpress.XtraEditors.TextEdit();
            this.lblUser = new DevExpress.XtraEditors.LabelControl();
            this.picUser = new DevExpress.XtraEditors.PictureEdit();
            this.txtServer = new DevExpress.XtraEditors.TextEdit();
            this.lblServer = new DevExpress.XtraEditors.LabelControl();
            this.picServer = new DevExpress.XtraEditors.PictureEdit();
            this.txtDatabase = new DevExpress.XtraEditors.TextEdit();
            this.lblDatabase = new DevExpress.XtraEditors.LabelControl();
            this.picDatabase = new DevExpress.XtraEditors.PictureEdit();
            this.prgLoading = new DevExpress.XtraWaitForm.ProgressPanel();
            this.cmdCheckConnection = new DevExpress.XtraEditors.SimpleButton();
            this.grdTestResults = new DevExpress.XtraGrid.GridControl();
            this.grdViewTestResults = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.colTestName = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colTestInfo = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colTestResultIcon = new DevExpress.XtraGrid.Columns.GridColumn();
            this.picTestResultIcon = new DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit();
            this.colTestMessage = new DevExpress.XtraGrid.Columns.GridColumn();
            this.cmdLoadFromEnvironment = new DevExpress.XtraEditors.SimpleButton();
            this.txtEnvironmentFile = new DevExpress.XtraEditors.ButtonEdit();
            this.lblEnvironmentFile = new DevExpress.XtraEditors.LabelControl();
            this.picEnvironmentFile = new DevExpress.XtraEditors.PictureEdit();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.picHeader = new DevExpress.XtraEditors.PictureEdit();
            this.lblHeader = new System.Windows.Forms.Label();
            this.picInfo = new DevExpress.XtraEditors.PictureEdit();
            this.tabPane = new DevExpress.XtraBars.Navigation.TabPane();
            this.tabPageConnectionTest = new DevExpress.XtraBars.Navigation.TabNavigationPage();
            this.tabPageEnableServiceBroker = new DevExpress.XtraBars.Navigation.TabNavigationPage();
            this.chkServiceBrokerState = new DevExpress.XtraEditors.CheckEdit();
            this.lblServiceBrokerStateTitel = new DevExpress.XtraEditors.LabelControl();
            this.cmdCheckServiceBrokerState = new DevExpress.XtraEditors.SimpleButton();
            this.lblServiceBrokerInfo1 = new DevExpress.XtraEditors.LabelControl();
            this.lblServiceBrokerInfo2 = new DevExpress.XtraEditors.LabelControl();
            this.lblServiceBrokerInfo3 = new DevExpress.XtraEditors.LabelControl();
            this.lblServiceBrokerInfoHeader = new DevExpress.XtraEditors.LabelControl();
            this.cmdEnableServiceBroker = new DevExpress.XtraEditors.SimpleButton();
            this.lblEnableServiceBrokerHeader = new DevExpress.XtraEditors.LabelControl();
            ((System.ComponentModel.ISupportInitialize)(this.grpDatabase)).BeginInit();
            this.grpDatabase.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtPassword.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picPassword.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUser.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picUser.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtServer.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picServer.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDatabase.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picDatabase.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdTestResults)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewTestResults)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picTestResultIcon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtEnvironmentFile.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picEnvironmentFile.Properties)).BeginInit();
            this.pnlHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabPane)).BeginInit();
            this.tabPane.SuspendLayout();
            this.tabPageConnectionTest.SuspendLayout();
            this.tabPageEnableServiceBroker.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkServiceBrokerState.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // grpDatabase
            // 
            this.grpDatabase.Controls.Add(this.txtPassword);
            this.grpDatabase.Controls.Add(this.lblPassword);
            this.grpDatabase.Controls.Add(this.picPassword);
            this.grpDatabase.Controls.Add(this.txtUser);
            this.grpDatabase.Controls.Add(this.lblUser);
            this.grpDatabase.Controls.Add(this.picUser);
            this.grpDatabase.Controls.Add(this.txtServer);
            this.grpDatabase.Controls.Add(this.lblServer);
            this.grpDatabase.Controls.Add(this.picServer);
            this.grpDatabase.Controls.Add(this.txtDatabase);
            this.grpDatabase.Controls.Add(this.lblDatabase);
            this.grpDatabase.Controls.Add(this.picDatabase);
            this.grpDatabase.Location = new System.Drawing.Point(3, 68);
            this.grpDatabase.Name = "grpDatabase";
            this.grpDatabase.Size = new System.Drawing.Size(527, 156);
            this.grpDatabase.TabIndex = 0;
            this.grpDatabase.Text = "Verbindungsinformationen";
            // 
            // txtPassword
            // 
            this.txtPassword.Location = new System.Drawing.Point(136, 117);
            this.txtPassword.Name = "txtPassword";
            editorButtonImageOptions3.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("editorButtonImageOptions3.SvgImage")));
            editorButtonImageOptions3.SvgImageSize = new System.Drawing.Size(16, 16);
            this.txtPassword.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, editorButtonImageOptions3, new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), serializableAppearanceObject1, serializableAppearanceObject2, serializableAppearanceObject3, serializableAppearanceObject4, "", null, null, DevExpress.Utils.ToolTipAnchor.Default)});
            this.txtPassword.Properties.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(125, 22);
            this.txtPassword.TabIndex = 3;
            this.txtPassword.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.txtPassword_ButtonClick);
            this.txtPassword.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ConnectionInputField_KeyDown);
            // 
            // lblPassword
            // 
            this.lblPassword.Location = new System.Drawing.Point(35, 120);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(44, 13);
            this.lblPassword.TabIndex = 10;
            this.lblPassword.Text = "Passwort";
            // 
            // picPassword
            // 
            this.picPassword.EditValue = global::Produktassistent.Properties.Resources.LogIn_Codes;
            this.picPassword.Location = new System.Drawing.Point(5, 115);
            this.picPassword.Name = "picPassword";
            this.picPassword.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picPassword.Properties.Appearance.Options.UseBackColor = true;
            this.picPassword.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picPassword.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picPassword.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picPassword.Size = new System.Drawing.Size(24, 24);
            this.picPassword.TabIndex = 9;
            // 
            // txtUser
            // 
            this.txtUser.Location = new System.Drawing.Point(136, 87);
            this.txtUser.Name = "txtUser";
            this.txtUser.Size = new System.Drawing.Size(125, 20);
            this.txtUser.TabIndex = 2;
            this.txtUser.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ConnectionInputField_KeyDown);
            // 
            // lblUser
            // 
            this.lblUser.Location = new System.Drawing.Point(35, 90);
            this.lblUser.Name = "lblUser";
            this.lblUser.Size = new System.Drawing.Size(43, 13);
            this.lblUser.TabIndex = 7;
            this.lblUser.Text = "Benutzer";
            // 
            // picUser
            // 
            this.picUser.EditValue = global::Produktassistent.Properties.Resources.Bearbeiter__Er_u_Sie__24;
            this.picUser.Location = new System.Drawing.Point(5, 85);
            this.picUser.Name = "picUser";
            this.picUser.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picUser.Properties.Appearance.Options.UseBackColor = true;
            this.picUser.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picUser.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picUser.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picUser.Size = new System.Drawing.Size(24, 24);
            this.picUser.TabIndex = 6;
            // 
            // txtServer
            // 
            this.txtServer.Location = new System.Drawing.Point(136, 25);
            this.txtServer.Name = "txtServer";
            this.txtServer.Size = new System.Drawing.Size(224, 20);
            this.txtServer.TabIndex = 0;
            this.txtServer.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ConnectionInputField_KeyDown);
            // 
            // lblServer
            // 
            this.lblServer.Location = new System.Drawing.Point(35, 28);
            this.lblServer.Name = "lblServer";
            this.lblServer.Size = new System.Drawing.Size(95, 13);
            this.lblServer.TabIndex = 4;
            this.lblServer.Text = "Sql Server / Instanz";
            // 
            // picServer
            // 
            this.picServer.EditValue = global::Produktassistent.Properties.Resources.Fernwartung;
            this.picServer.Location = new System.Drawing.Point(5, 23);
            this.picServer.Name = "picServer";
            this.picServer.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picServer.Properties.Appearance.Options.UseBackColor = true;
            this.picServer.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picServer.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picServer.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picServer.Size = new System.Drawing.Size(24, 24);
            this.picServer.TabIndex = 3;
            // 
            // txtDatabase
            // 
            this.txtDatabase.Location = new System.Drawing.Point(136, 55);
            this.txtDatabase.Name = "txtDatabase";
            this.txtDatabase.Size = new System.Drawing.Size(224, 20);
            this.txtDatabase.TabIndex = 1;
            this.txtDatabase.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ConnectionInputField_KeyDown);
            // 
            // lblDatabase
            // 
            this.lblDatabase.Location = new System.Drawing.Point(35, 58);
            this.lblDatabase.Name = "lblDatabase";
            this.lblDatabase.Size = new System.Drawing.Size(52, 13);
            this.lblDatabase.TabIndex = 1;
            this.lblDatabase.Text = "Datenbank";
            // 
            // picDatabase
            // 
            this.picDatabase.EditValue = resources.GetObject("picDatabase.EditValue");
            this.picDatabase.Location = new System.Drawing.Point(5, 53);
            this.picDatabase.Name = "picDatabase";
            this.picDatabase.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picDatabase.Properties.Appearance.Options.UseBackColor = true;
            this.picDatabase.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picDatabase.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picDatabase.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picDatabase.Size = new System.Drawing.Size(24, 24);
            this.picDatabase.TabIndex = 0;
            // 
            // prgLoading
            // 
            this.prgLoading.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.prgLoading.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.prgLoading.Appearance.Options.UseBackColor = true;
            this.prgLoading.AppearanceCaption.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.prgLoading.AppearanceCaption.Options.UseFont = true;
            this.prgLoading.AppearanceDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.prgLoading.AppearanceDescription.Options.UseFont = true;
            this.prgLoading.Location = new System.Drawing.Point(637, 3);
            this.prgLoading.Name = "prgLoading";
            this.prgLoading.Size = new System.Drawing.Size(32, 26);
            this.prgLoading.TabIndex = 14;
            // 
            // cmdCheckConnection
            // 
            this.cmdCheckConnection.ImageOptions.Image = ((System.Drawing.Image)(resources.GetObject("cmdCheckConnection.ImageOptions.Image")));
            this.cmdCheckConnection.Location = new System.Drawing.Point(5, 6);
            this.cmdCheckConnection.Name = "cmdCheckConnection";
            this.cmdCheckConnection.Size = new System.Drawing.Size(129, 23);
            this.cmdCheckConnection.TabIndex = 4;
            this.cmdCheckConnection.Text = "Verbindung Testen";
            this.cmdCheckConnection.Click += new System.EventHandler(this.cmdCheckConnection_Click);
            // 
            // grdTestResults
            // 
            this.grdTestResults.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grdTestResults.Location = new System.Drawing.Point(5, 35);
            this.grdTestResults.MainView = this.grdViewTestResults;
            this.grdTestResults.Name = "grdTestResults";
            this.grdTestResults.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.picTestResultIcon});
            this.grdTestResults.Size = new System.Drawing.Size(656, 274);
            this.grdTestResults.TabIndex = 0;
            this.grdTestResults.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grdViewTestResults});
            // 
            // grdViewTestResults
            // 
            this.grdViewTestResults.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.colTestName,
            this.colTestInfo,
            this.colTestResultIcon,
            this.colTestMessage});
            this.grdViewTestResults.GridControl = this.grdTestResults;
            this.grdViewTestResults.Name = "grdViewTestResults";
            this.grdViewTestResults.OptionsBehavior.Editable = false;
            this.grdViewTestResults.OptionsView.ShowGroupPanel = false;
            this.grdViewTestResults.OptionsView.ShowIndicator = false;
            this.grdViewTestResults.CustomDrawCell += new DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventHandler(this.grdViewTestResults_CustomDrawCell);
            this.grdViewTestResults.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.grdViewTestResults_CustomUnboundColumnData);
            // 
            // colTestName
            // 
            this.colTestName.Caption = "Test";
            this.colTestName.FieldName = "TestName";
            this.colTestName.Name = "colTestName";
            this.colTestName.OptionsColumn.FixedWidth = true;
            this.colTestName.Visible = true;
            this.colTestName.VisibleIndex = 0;
            this.colTestName.Width = 150;
            // 
            // colTestInfo
            // 
            this.colTestInfo.Caption = "Info";
            this.colTestInfo.FieldName = "TestInfo";
            this.colTestInfo.Name = "colTestInfo";
            this.colTestInfo.OptionsColumn.FixedWidth = true;
            this.colTestInfo.Visible = true;
            this.colTestInfo.VisibleIndex = 1;
            this.colTestInfo.Width = 150;
            // 
            // colTestResultIcon
            // 
            this.colTestResultIcon.Caption = " ";
            this.colTestResultIcon.ColumnEdit = this.picTestResultIcon;
            this.colTestResultIcon.FieldName = "colTestResultIcon";
            this.colTestResultIcon.Name = "colTestResultIcon";
            this.colTestResultIcon.OptionsColumn.FixedWidth = true;
            this.colTestResultIcon.UnboundType = DevExpress.Data.UnboundColumnType.Object;
            this.colTestResultIcon.Visible = true;
            this.colTestResultIcon.VisibleIndex = 2;
            this.colTestResultIcon.Width = 20;
            // 
            // picTestResultIcon
            // 
            this.picTestResultIcon.Name = "picTestResultIcon";
            this.picTestResultIcon.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            // 
            // colTestMessage
            // 
            this.colTestMessage.Caption = "Nachricht";
            this.colTestMessage.FieldName = "TestResultMessage";
            this.colTestMessage.Name = "colTestMessage";
            this.colTestMessage.Visible = true;
            this.colTestMessage.VisibleIndex = 3;
            this.colTestMessage.Width = 180;
            // 
            // cmdLoadFromEnvironment
            // 
            this.cmdLoadFromEnvironment.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdLoadFromEnvironment.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.cmdLoadFromEnvironment.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.cmdLoadFromEnvironment.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("cmdLoadFromEnvironment.ImageOptions.SvgImage")));
            this.cmdLoadFromEnvironment.ImageOptions.SvgImageSize = new System.Drawing.Size(24, 24);
            this.cmdLoadFromEnvironment.Location = new System.Drawing.Point(445, 37);
            this.cmdLoadFromEnvironment.Name = "cmdLoadFromEnvironment";
            this.cmdLoadFromEnvironment.Size = new System.Drawing.Size(28, 25);
            this.cmdLoadFromEnvironment.TabIndex = 15;
            this.cmdLoadFromEnvironment.ToolTip = "Verbindungsinformationen aus Umgebungsdatei übernehmen";
            this.cmdLoadFromEnvironment.Click += new System.EventHandler(this.cmdLoadFromEnvironment_Click);
            // 
            // txtEnvironmentFile
            // 
            this.txtEnvironmentFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtEnvironmentFile.Location = new System.Drawing.Point(134, 40);
            this.txtEnvironmentFile.Name = "txtEnvironmentFile";
            editorButtonImageOptions4.SvgImageSize = new System.Drawing.Size(16, 16);
            this.txtEnvironmentFile.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis, "", -1, true, true, false, editorButtonImageOptions4, new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), serializableAppearanceObject5, serializableAppearanceObject6, serializableAppearanceObject7, serializableAppearanceObject8, "", null, null, DevExpress.Utils.ToolTipAnchor.Default)});
            this.txtEnvironmentFile.Size = new System.Drawing.Size(305, 20);
            this.txtEnvironmentFile.TabIndex = 16;
            this.txtEnvironmentFile.ToolTip = "Die Verbindungsinformationen können auch aus einer Umgebungsdatei eingelesen werden.\r\nDiese kann hier ausgewählt werden.";
            this.txtEnvironmentFile.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.txtEnvironmentFile_ButtonClick);
            // 
            // lblEnvironmentFile
            // 
            this.lblEnvironmentFile.Location = new System.Drawing.Point(33, 43);
            this.lblEnvironmentFile.Name = "lblEnvironmentFile";
            this.lblEnvironmentFile.Size = new System.Drawing.Size(80, 13);
            this.lblEnvironmentFile.TabIndex = 18;
            this.lblEnvironmentFile.Text = "Umgebungsdatei";
            this.lblEnvironmentFile.ToolTip = "Die Verbindungsinformationen können auch aus einer Umgebungsdatei eingelesen werden.\r\nDiese kann hier ausgewählt werden.";
            // 
            // picEnvironmentFile
            // 
            this.picEnvironmentFile.EditValue = resources.GetObject("picEnvironmentFile.EditValue");
            this.picEnvironmentFile.Location = new System.Drawing.Point(3, 38);
            this.picEnvironmentFile.Name = "picEnvironmentFile";
            this.picEnvironmentFile.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picEnvironmentFile.Properties.Appearance.Options.UseBackColor = true;
            this.picEnvironmentFile.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picEnvironmentFile.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picEnvironmentFile.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picEnvironmentFile.Size = new System.Drawing.Size(24, 24);
            this.picEnvironmentFile.TabIndex = 17;
            this.picEnvironmentFile.ToolTip = "Die Verbindungsinformationen können auch aus einer Umgebungsdatei eingelesen werden.\r\nDiese kann hier ausgewählt werden.";
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.Silver;
            this.pnlHeader.Controls.Add(this.prgLoading);
            this.pnlHeader.Controls.Add(this.picHeader);
            this.pnlHeader.Controls.Add(this.lblHeader);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(0, 0);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(672, 32);
            this.pnlHeader.TabIndex = 21;
            // 
            // picHeader
            // 
            this.picHeader.EditValue = global::Produktassistent.Properties.Resources.cloud_ok_16;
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
            this.lblHeader.Size = new System.Drawing.Size(151, 23);
            this.lblHeader.TabIndex = 0;
            this.lblHeader.Text = "Datenbank-Tools";
            // 
            // picInfo
            // 
            this.picInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.picInfo.EditValue = resources.GetObject("picInfo.EditValue");
            this.picInfo.Location = new System.Drawing.Point(637, 6);
            this.picInfo.Name = "picInfo";
            this.picInfo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picInfo.Properties.Appearance.Options.UseBackColor = true;
            this.picInfo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picInfo.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picInfo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picInfo.Size = new System.Drawing.Size(24, 24);
            this.picInfo.TabIndex = 22;
            this.picInfo.ToolTip = "Hier kann die Verbindung zu einer Datenbank überprüft werden. \r\nDies dient lediglich dem Test einer Verbindung. Hier werden keine Umgebunsdateien für andere Programme erstellt.";
            // 
            // tabPane
            // 
            this.tabPane.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabPane.Controls.Add(this.tabPageConnectionTest);
            this.tabPane.Controls.Add(this.tabPageEnableServiceBroker);
            this.tabPane.Location = new System.Drawing.Point(3, 230);
            this.tabPane.Name = "tabPane";
            this.tabPane.Pages.AddRange(new DevExpress.XtraBars.Navigation.NavigationPageBase[] {
            this.tabPageConnectionTest,
            this.tabPageEnableServiceBroker});
            this.tabPane.RegularSize = new System.Drawing.Size(664, 341);
            this.tabPane.SelectedPage = this.tabPageConnectionTest;
            this.tabPane.Size = new System.Drawing.Size(664, 341);
            this.tabPane.TabIndex = 22;
            this.tabPane.Text = "tabPane1";
            this.tabPane.SelectedPageChanged += new DevExpress.XtraBars.Navigation.SelectedPageChangedEventHandler(this.tabPane_SelectedPageChanged);
            // 
            // tabPageConnectionTest
            // 
            this.tabPageConnectionTest.Caption = "Verbindungstest";
            this.tabPageConnectionTest.Controls.Add(this.grdTestResults);
            this.tabPageConnectionTest.Controls.Add(this.picInfo);
            this.tabPageConnectionTest.Controls.Add(this.cmdCheckConnection);
            this.tabPageConnectionTest.Name = "tabPageConnectionTest";
            this.tabPageConnectionTest.PageText = "Verbindungstest";
            this.tabPageConnectionTest.Size = new System.Drawing.Size(664, 312);
            // 
            // tabPageEnableServiceBroker
            // 
            this.tabPageEnableServiceBroker.Caption = "Service Broker";
            this.tabPageEnableServiceBroker.Controls.Add(this.lblEnableServiceBrokerHeader);
            this.tabPageEnableServiceBroker.Controls.Add(this.cmdEnableServiceBroker);
            this.tabPageEnableServiceBroker.Controls.Add(this.lblServiceBrokerInfoHeader);
            this.tabPageEnableServiceBroker.Controls.Add(this.lblServiceBrokerInfo3);
            this.tabPageEnableServiceBroker.Controls.Add(this.chkServiceBrokerState);
            this.tabPageEnableServiceBroker.Controls.Add(this.lblServiceBrokerInfo2);
            this.tabPageEnableServiceBroker.Controls.Add(this.lblServiceBrokerInfo1);
            this.tabPageEnableServiceBroker.Controls.Add(this.lblServiceBrokerStateTitel);
            this.tabPageEnableServiceBroker.Controls.Add(this.cmdCheckServiceBrokerState);
            this.tabPageEnableServiceBroker.Name = "tabPageEnableServiceBroker";
            this.tabPageEnableServiceBroker.Size = new System.Drawing.Size(664, 312);
            // 
            // chkServiceBrokerState
            // 
            this.chkServiceBrokerState.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.chkServiceBrokerState.Location = new System.Drawing.Point(356, 6);
            this.chkServiceBrokerState.Name = "chkServiceBrokerState";
            this.chkServiceBrokerState.Properties.Appearance.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkServiceBrokerState.Properties.Appearance.ForeColor = System.Drawing.Color.DarkRed;
            this.chkServiceBrokerState.Properties.Appearance.Options.UseFont = true;
            this.chkServiceBrokerState.Properties.Appearance.Options.UseForeColor = true;
            this.chkServiceBrokerState.Properties.Caption = "Service Broker ist deaktiviert";
            this.chkServiceBrokerState.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Custom;
            this.chkServiceBrokerState.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.chkServiceBrokerState.Properties.ImageOptions.ImageChecked = global::Produktassistent.Properties.Resources.state_running;
            this.chkServiceBrokerState.Properties.ImageOptions.ImageUnchecked = global::Produktassistent.Properties.Resources.state_stopped;
            this.chkServiceBrokerState.Properties.ReadOnly = true;
            this.chkServiceBrokerState.Size = new System.Drawing.Size(305, 36);
            this.chkServiceBrokerState.TabIndex = 4;
            // 
            // lblServiceBrokerStateTitel
            // 
            this.lblServiceBrokerStateTitel.Appearance.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServiceBrokerStateTitel.Appearance.Options.UseFont = true;
            this.lblServiceBrokerStateTitel.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.lblServiceBrokerStateTitel.ImageOptions.Image = global::Produktassistent.Properties.Resources.servicebroker_large;
            this.lblServiceBrokerStateTitel.Location = new System.Drawing.Point(5, 6);
            this.lblServiceBrokerStateTitel.Name = "lblServiceBrokerStateTitel";
            this.lblServiceBrokerStateTitel.Size = new System.Drawing.Size(138, 36);
            this.lblServiceBrokerStateTitel.TabIndex = 1;
            this.lblServiceBrokerStateTitel.Text = "Service Broker";
            // 
            // cmdCheckServiceBrokerState
            // 
            this.cmdCheckServiceBrokerState.ImageOptions.Image = global::Produktassistent.Properties.Resources.button_help_update_24px;
            this.cmdCheckServiceBrokerState.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter;
            this.cmdCheckServiceBrokerState.Location = new System.Drawing.Point(11, 248);
            this.cmdCheckServiceBrokerState.Name = "cmdCheckServiceBrokerState";
            this.cmdCheckServiceBrokerState.Size = new System.Drawing.Size(127, 34);
            this.cmdCheckServiceBrokerState.TabIndex = 0;
            this.cmdCheckServiceBrokerState.Text = "Status überprüfen";
            this.cmdCheckServiceBrokerState.Click += new System.EventHandler(this.cmdCheckServiceBrokerState_Click);
            // 
            // lblServiceBrokerInfo1
            // 
            this.lblServiceBrokerInfo1.Appearance.Options.UseTextOptions = true;
            this.lblServiceBrokerInfo1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            this.lblServiceBrokerInfo1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblServiceBrokerInfo1.Location = new System.Drawing.Point(11, 82);
            this.lblServiceBrokerInfo1.Name = "lblServiceBrokerInfo1";
            this.lblServiceBrokerInfo1.Size = new System.Drawing.Size(305, 71);
            this.lblServiceBrokerInfo1.TabIndex = 0;
            this.lblServiceBrokerInfo1.Text = resources.GetString("lblServiceBrokerInfo1.Text");
            // 
            // lblServiceBrokerInfo2
            // 
            this.lblServiceBrokerInfo2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblServiceBrokerInfo2.Appearance.Options.UseTextOptions = true;
            this.lblServiceBrokerInfo2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            this.lblServiceBrokerInfo2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblServiceBrokerInfo2.Location = new System.Drawing.Point(356, 85);
            this.lblServiceBrokerInfo2.Name = "lblServiceBrokerInfo2";
            this.lblServiceBrokerInfo2.Size = new System.Drawing.Size(305, 52);
            this.lblServiceBrokerInfo2.TabIndex = 1;
            this.lblServiceBrokerInfo2.Text = resources.GetString("lblServiceBrokerInfo2.Text");
            // 
            // lblServiceBrokerInfo3
            // 
            this.lblServiceBrokerInfo3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblServiceBrokerInfo3.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblServiceBrokerInfo3.Appearance.Options.UseFont = true;
            this.lblServiceBrokerInfo3.Appearance.Options.UseTextOptions = true;
            this.lblServiceBrokerInfo3.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            this.lblServiceBrokerInfo3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblServiceBrokerInfo3.Location = new System.Drawing.Point(356, 143);
            this.lblServiceBrokerInfo3.Name = "lblServiceBrokerInfo3";
            this.lblServiceBrokerInfo3.Size = new System.Drawing.Size(305, 65);
            this.lblServiceBrokerInfo3.TabIndex = 2;
            this.lblServiceBrokerInfo3.Text = resources.GetString("lblServiceBrokerInfo3.Text");
            // 
            // lblServiceBrokerInfoHeader
            // 
            this.lblServiceBrokerInfoHeader.Appearance.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServiceBrokerInfoHeader.Appearance.Options.UseFont = true;
            this.lblServiceBrokerInfoHeader.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.lblServiceBrokerInfoHeader.ImageOptions.Image = global::Produktassistent.Properties.Resources.info_24;
            this.lblServiceBrokerInfoHeader.Location = new System.Drawing.Point(11, 54);
            this.lblServiceBrokerInfoHeader.Name = "lblServiceBrokerInfoHeader";
            this.lblServiceBrokerInfoHeader.Size = new System.Drawing.Size(317, 28);
            this.lblServiceBrokerInfoHeader.TabIndex = 5;
            this.lblServiceBrokerInfoHeader.Text = "Was ist der Service-Broker / Was macht er?";
            // 
            // cmdEnableServiceBroker
            // 
            this.cmdEnableServiceBroker.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdEnableServiceBroker.ImageOptions.Image = global::Produktassistent.Properties.Resources.button_help_update_24px;
            this.cmdEnableServiceBroker.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter;
            this.cmdEnableServiceBroker.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("cmdEnableServiceBroker.ImageOptions.SvgImage")));
            this.cmdEnableServiceBroker.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full;
            this.cmdEnableServiceBroker.ImageOptions.SvgImageSize = new System.Drawing.Size(24, 24);
            this.cmdEnableServiceBroker.Location = new System.Drawing.Point(488, 248);
            this.cmdEnableServiceBroker.Name = "cmdEnableServiceBroker";
            this.cmdEnableServiceBroker.Size = new System.Drawing.Size(173, 34);
            this.cmdEnableServiceBroker.TabIndex = 6;
            this.cmdEnableServiceBroker.Text = "Service-Broker aktivieren";
            this.cmdEnableServiceBroker.Click += new System.EventHandler(this.cmdEnableServiceBroker_Click);
            // 
            // lblEnableServiceBrokerHeader
            // 
            this.lblEnableServiceBrokerHeader.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblEnableServiceBrokerHeader.Appearance.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblEnableServiceBrokerHeader.Appearance.Options.UseFont = true;
            this.lblEnableServiceBrokerHeader.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.lblEnableServiceBrokerHeader.ImageOptions.Image = global::Produktassistent.Properties.Resources.info_24;
            this.lblEnableServiceBrokerHeader.Location = new System.Drawing.Point(356, 54);
            this.lblEnableServiceBrokerHeader.Name = "lblEnableServiceBrokerHeader";
            this.lblEnableServiceBrokerHeader.Size = new System.Drawing.Size(188, 28);
            this.lblEnableServiceBrokerHeader.TabIndex = 7;
            this.lblEnableServiceBrokerHeader.Text = "Service-Broker aktivieren";
            // 
            // DatabaseToolsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabPane);
            this.Controls.Add(this.cmdLoadFromEnvironment);
            this.Controls.Add(this.pnlHeader);
            this.Controls.Add(this.picEnvironmentFile);
            this.Controls.Add(this.txtEnvironmentFile);
            this.Controls.Add(this.grpDatabase);
            this.Controls.Add(this.lblEnvironmentFile);
            this.Name = "DatabaseToolsPage";
            this.Size = new System.Drawing.Size(672, 574);
            ((System.ComponentModel.ISupportInitialize)(this.grpDatabase)).EndInit();
            this.grpDatabase.ResumeLayout(false);
            this.grpDatabase.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtPassword.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picPassword.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUser.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picUser.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtServer.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picServer.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDatabase.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picDatabase.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdTestResults)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewTestResults)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picTestResultIcon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtEnvironmentFile.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picEnvironmentFile.Properties)).EndInit();
            this.pnlHeader.ResumeLayout(false);
            this.pnlHeader.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabPane)).EndInit();
            this.tabPane.ResumeLayout(false);
            this.tabPageConnectionTest.ResumeLayout(false);
            this.tabPageEnableServiceBroker.ResumeLayout(false);
            this.tabPageEnableServiceBroker.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkServiceBrokerState.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private DevExpress.XtraEditors.GroupControl grpDatabase;
        private DevExpress.XtraEditors.LabelControl lblDatabase;
        private DevExpress.XtraEditors.PictureEdit picDatabase;
        private DevExpress.XtraEditors.TextEdit txtServer;
        private DevExpress.XtraEditors.LabelControl lblServer;
        private DevExpress.XtraEditors.PictureEdit picServer;
        private DevExpress.XtraEditors.TextEdit txtDatabase;
        private DevExpress.XtraEditors.TextEdit txtUser;
        private DevExpress.XtraEditors.LabelControl lblUser;
        private DevExpress.XtraEditors.PictureEdit picUser;
        private DevExpress.XtraEditors.LabelControl lblPassword;
        private DevExpress.XtraEditors.PictureEdit picPassword;
        private DevExpress.XtraEditors.ButtonEdit txtPassword;
        private DevExpress.XtraGrid.GridControl grdTestResults;
        private DevExpress.XtraGrid.Views.Grid.GridView grdViewTestResults;
        private DevExpress.XtraGrid.Columns.GridColumn colTestName;
        private DevExpress.XtraGrid.Columns.GridColumn colTestInfo;
        private DevExpress.XtraGrid.Columns.GridColumn colTestMessage;
        private DevExpress.XtraEditors.SimpleButton cmdCheckConnection;
        internal DevExpress.XtraWaitForm.ProgressPanel prgLoading;
        private DevExpress.XtraGrid.Columns.GridColumn colTestResultIcon;
        private DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit picTestResultIcon;
        private DevExpress.XtraEditors.SimpleButton cmdLoadFromEnvironment;
        private DevExpress.XtraEditors.ButtonEdit txtEnvironmentFile;
        private DevExpress.XtraEditors.LabelControl lblEnvironmentFile;
        private DevExpress.XtraEditors.PictureEdit picEnvironmentFile;
        private System.Windows.Forms.Panel pnlHeader;
        private System.Windows.Forms.Label lblHeader;
        private DevExpress.XtraEditors.PictureEdit picInfo;
        private DevExpress.XtraEditors.PictureEdit picHeader;
        private DevExpress.XtraBars.Navigation.TabPane tabPane;
        private DevExpress.XtraBars.Navigation.TabNavigationPage tabPageConnectionTest;
        private DevExpress.XtraBars.Navigation.TabNavigationPage tabPageEnableServiceBroker;
        private DevExpress.XtraEditors.LabelControl lblServiceBrokerStateTitel;
        private DevExpress.XtraEditors.SimpleButton cmdCheckServiceBrokerState;
        private DevExpress.XtraEditors.CheckEdit chkServiceBrokerState;
        private DevExpress.XtraEditors.LabelControl lblServiceBrokerInfo3;
        private DevExpress.XtraEditors.LabelControl lblServiceBrokerInfo2;
        private DevExpress.XtraEditors.LabelControl lblServiceBrokerInfo1;
        private DevExpress.XtraEditors.LabelControl lblServiceBrokerInfoHeader;
        private DevExpress.XtraEditors.LabelControl lblEnableServiceBrokerHeader;
        private DevExpress.XtraEditors.SimpleButton cmdEnableServiceBroker;
    }
}
