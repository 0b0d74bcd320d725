namespace Produktassistent.Settings.Customer
{
    partial class CustomerInformationControl
    {

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CustomerInformationControl));
            this.grpCustomer = new DevExpress.XtraEditors.GroupControl();
            this.picNeedsCustomerId = new DevExpress.XtraEditors.PictureEdit();
            this.lblCompany = new DevExpress.XtraEditors.LabelControl();
            this.txtCompany = new DevExpress.XtraEditors.TextEdit();
            this.lblCustomerName = new DevExpress.XtraEditors.LabelControl();
            this.txtCustomerName = new DevExpress.XtraEditors.TextEdit();
            this.lblCustomerId = new DevExpress.XtraEditors.LabelControl();
            this.txtCustomerId = new DevExpress.XtraEditors.TextEdit();
            this.grpAddress = new DevExpress.XtraEditors.GroupControl();
            this.txtCity = new DevExpress.XtraEditors.TextEdit();
            this.lblPostCode = new DevExpress.XtraEditors.LabelControl();
            this.txtPostCode = new DevExpress.XtraEditors.TextEdit();
            this.lblAddressStreet = new DevExpress.XtraEditors.LabelControl();
            this.txtStreet = new DevExpress.XtraEditors.TextEdit();
            this.lblAddressName = new DevExpress.XtraEditors.LabelControl();
            this.txtAddressName = new DevExpress.XtraEditors.TextEdit();
            this.grpUserData = new DevExpress.XtraEditors.GroupControl();
            this.picNeedsEmail = new DevExpress.XtraEditors.PictureEdit();
            this.picNeedsLastName = new DevExpress.XtraEditors.PictureEdit();
            this.picNeedsFirstName = new DevExpress.XtraEditors.PictureEdit();
            this.lblUserTelefone = new DevExpress.XtraEditors.LabelControl();
            this.txtUserTelefone = new DevExpress.XtraEditors.TextEdit();
            this.lblUserEmail = new DevExpress.XtraEditors.LabelControl();
            this.txtUserEmail = new DevExpress.XtraEditors.TextEdit();
            this.lblUserLastName = new DevExpress.XtraEditors.LabelControl();
            this.txtUserLastName = new DevExpress.XtraEditors.TextEdit();
            this.lblUserFirstName = new DevExpress.XtraEditors.LabelControl();
            this.txtUserFirstName = new DevExpress.XtraEditors.TextEdit();
            this.pnlFooter = new DevExpress.XtraEditors.PanelControl();
            this.cmdSave = new DevExpress.XtraEditors.SimpleButton();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.picInfo = new DevExpress.XtraEditors.PictureEdit();
            this.picHeader = new DevExpress.XtraEditors.PictureEdit();
            this.lblHeader = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.grpCustomer)).BeginInit();
            this.grpCustomer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsCustomerId.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCompany.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCustomerName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCustomerId.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpAddress)).BeginInit();
            this.grpAddress.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtCity.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtPostCode.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtStreet.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAddressName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpUserData)).BeginInit();
            this.grpUserData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsEmail.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsLastName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsFirstName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserTelefone.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserEmail.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserLastName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserFirstName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlFooter)).BeginInit();
            this.pnlFooter.SuspendLayout();
            this.pnlHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // grpCustomer
            // 
            this.grpCustomer.Controls.Add(this.picNeedsCustomerId);
            this.grpCustomer.Controls.Add(this.lblCompany);
            this.grpCustomer.Controls.Add(this.txtCompany);
            this.grpCustomer.Controls.Add(this.lblCustomerName);
            this.grpCustomer.Controls.Add(this.txtCustomerName);
            this.grpCustomer.Controls.Add(this.lblCustomerId);
            this.grpCustomer.Controls.Add(this.txtCustomerId);
            this.grpCustomer.Location = new System.Drawing.Point(10, 38);
            this.grpCustomer.Name = "grpCustomer";
            this.grpCustomer.Size = new System.Drawing.Size(335, 109);
            this.grpCustomer.TabIndex = 0;
            this.grpCustomer.Text = "Kundendaten";
            // 
            // picNeedsCustomerId
            // 
            this.picNeedsCustomerId.EditValue = global::Produktassistent.Properties.Resources.ExcamationRed16;
            this.picNeedsCustomerId.Location = new System.Drawing.Point(80, 28);
            this.picNeedsCustomerId.Name = "picNeedsCustomerId";
            this.picNeedsCustomerId.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picNeedsCustomerId.Properties.Appearance.Options.UseBackColor = true;
            this.picNeedsCustomerId.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picNeedsCustomerId.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picNeedsCustomerId.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch;
            this.picNeedsCustomerId.Size = new System.Drawing.Size(16, 16);
            this.picNeedsCustomerId.TabIndex = 6;
            // 
            // lblCompany
            // 
            this.lblCompany.Location = new System.Drawing.Point(5, 78);
            this.lblCompany.Name = "lblCompany";
            this.lblCompany.Size = new System.Drawing.Size(26, 13);
            this.lblCompany.TabIndex = 5;
            this.lblCompany.Text = "Firma";
            // 
            // txtCompany
            // 
            this.txtCompany.Location = new System.Drawing.Point(100, 78);
            this.txtCompany.Name = "txtCompany";
            this.txtCompany.Size = new System.Drawing.Size(230, 20);
            this.txtCompany.TabIndex = 4;
            // 
            // lblCustomerName
            // 
            this.lblCustomerName.Location = new System.Drawing.Point(5, 55);
            this.lblCustomerName.Name = "lblCustomerName";
            this.lblCustomerName.Size = new System.Drawing.Size(30, 13);
            this.lblCustomerName.TabIndex = 3;
            this.lblCustomerName.Text = "Kunde";
            // 
            // txtCustomerName
            // 
            this.txtCustomerName.Location = new System.Drawing.Point(100, 52);
            this.txtCustomerName.Name = "txtCustomerName";
            this.txtCustomerName.Size = new System.Drawing.Size(230, 20);
            this.txtCustomerName.TabIndex = 2;
            // 
            // lblCustomerId
            // 
            this.lblCustomerId.Location = new System.Drawing.Point(5, 29);
            this.lblCustomerId.Name = "lblCustomerId";
            this.lblCustomerId.Size = new System.Drawing.Size(74, 13);
            this.lblCustomerId.TabIndex = 1;
            this.lblCustomerId.Text = "Kundennummer";
            // 
            // txtCustomerId
            // 
            this.txtCustomerId.Location = new System.Drawing.Point(100, 26);
            this.txtCustomerId.Name = "txtCustomerId";
            this.txtCustomerId.Size = new System.Drawing.Size(107, 20);
            this.txtCustomerId.TabIndex = 0;
            // 
            // grpAddress
            // 
            this.grpAddress.Controls.Add(this.txtCity);
            this.grpAddress.Controls.Add(this.lblPostCode);
            this.grpAddress.Controls.Add(this.txtPostCode);
            this.grpAddress.Controls.Add(this.lblAddressStreet);
            this.grpAddress.Controls.Add(this.txtStreet);
            this.grpAddress.Controls.Add(this.lblAddressName);
            this.grpAddress.Controls.Add(this.txtAddressName);
            this.grpAddress.Location = new System.Drawing.Point(360, 38);
            this.grpAddress.Name = "grpAddress";
            this.grpAddress.Size = new System.Drawing.Size(335, 109);
            this.grpAddress.TabIndex = 6;
            this.grpAddress.Text = "Betriebsdaten";
            // 
            // txtCity
            // 
            this.txtCity.Location = new System.Drawing.Point(159, 78);
            this.txtCity.Name = "txtCity";
            this.txtCity.Size = new System.Drawing.Size(171, 20);
            this.txtCity.TabIndex = 6;
            // 
            // lblPostCode
            // 
            this.lblPostCode.Location = new System.Drawing.Point(5, 81);
            this.lblPostCode.Name = "lblPostCode";
            this.lblPostCode.Size = new System.Drawing.Size(43, 13);
            this.lblPostCode.TabIndex = 5;
            this.lblPostCode.Text = "PLZ / Ort";
            // 
            // txtPostCode
            // 
            this.txtPostCode.Location = new System.Drawing.Point(85, 78);
            this.txtPostCode.Name = "txtPostCode";
            this.txtPostCode.Properties.MaxLength = 5;
            this.txtPostCode.Size = new System.Drawing.Size(68, 20);
            this.txtPostCode.TabIndex = 4;
            // 
            // lblAddressStreet
            // 
            this.lblAddressStreet.Location = new System.Drawing.Point(5, 55);
            this.lblAddressStreet.Name = "lblAddressStreet";
            this.lblAddressStreet.Size = new System.Drawing.Size(32, 13);
            this.lblAddressStreet.TabIndex = 3;
            this.lblAddressStreet.Text = "Straße";
            // 
            // txtStreet
            // 
            this.txtStreet.Location = new System.Drawing.Point(85, 52);
            this.txtStreet.Name = "txtStreet";
            this.txtStreet.Size = new System.Drawing.Size(245, 20);
            this.txtStreet.TabIndex = 2;
            // 
            // lblAddressName
            // 
            this.lblAddressName.Location = new System.Drawing.Point(5, 29);
            this.lblAddressName.Name = "lblAddressName";
            this.lblAddressName.Size = new System.Drawing.Size(60, 13);
            this.lblAddressName.TabIndex = 1;
            this.lblAddressName.Text = "Bezeichnung";
            // 
            // txtAddressName
            // 
            this.txtAddressName.Location = new System.Drawing.Point(85, 26);
            this.txtAddressName.Name = "txtAddressName";
            this.txtAddressName.Size = new System.Drawing.Size(245, 20);
            this.txtAddressName.TabIndex = 0;
            // 
            // grpUserData
            // 
            this.grpUserData.Controls.Add(this.picNeedsEmail);
            this.grpUserData.Controls.Add(this.picNeedsLastName);
            this.grpUserData.Controls.Add(this.picNeedsFirstName);
            this.grpUserData.Controls.Add(this.lblUserTelefone);
            this.grpUserData.Controls.Add(this.txtUserTelefone);
            this.grpUserData.Controls.Add(this.lblUserEmail);
            this.grpUserData.Controls.Add(this.txtUserEmail);
            this.grpUserData.Controls.Add(this.lblUserLastName);
            this.grpUserData.Controls.Add(this.txtUserLastName);
            this.grpUserData.Controls.Add(this.lblUserFirstName);
            this.grpUserData.Controls.Add(this.txtUserFirstName);
            this.grpUserData.Location = new System.Drawing.Point(10, 153);
            this.grpUserData.Name = "grpUserData";
            this.grpUserData.Size = new System.Drawing.Size(685, 112);
            this.grpUserData.TabIndex = 6;
            this.grpUserData.Text = "Nutzer";
            // 
            // picNeedsEmail
            // 
            this.picNeedsEmail.EditValue = global::Produktassistent.Properties.Resources.ExcamationRed16;
            this.picNeedsEmail.Location = new System.Drawing.Point(78, 55);
            this.picNeedsEmail.Name = "picNeedsEmail";
            this.picNeedsEmail.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picNeedsEmail.Properties.Appearance.Options.UseBackColor = true;
            this.picNeedsEmail.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picNeedsEmail.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picNeedsEmail.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch;
            this.picNeedsEmail.Size = new System.Drawing.Size(16, 16);
            this.picNeedsEmail.TabIndex = 10;
            // 
            // picNeedsLastName
            // 
            this.picNeedsLastName.EditValue = global::Produktassistent.Properties.Resources.ExcamationRed16;
            this.picNeedsLastName.Location = new System.Drawing.Point(413, 29);
            this.picNeedsLastName.Name = "picNeedsLastName";
            this.picNeedsLastName.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picNeedsLastName.Properties.Appearance.Options.UseBackColor = true;
            this.picNeedsLastName.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picNeedsLastName.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picNeedsLastName.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch;
            this.picNeedsLastName.Size = new System.Drawing.Size(16, 16);
            this.picNeedsLastName.TabIndex = 9;
            // 
            // picNeedsFirstName
            // 
            this.picNeedsFirstName.EditValue = global::Produktassistent.Properties.Resources.ExcamationRed16;
            this.picNeedsFirstName.Location = new System.Drawing.Point(78, 29);
            this.picNeedsFirstName.Name = "picNeedsFirstName";
            this.picNeedsFirstName.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picNeedsFirstName.Properties.Appearance.Options.UseBackColor = true;
            this.picNeedsFirstName.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picNeedsFirstName.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picNeedsFirstName.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch;
            this.picNeedsFirstName.Size = new System.Drawing.Size(16, 16);
            this.picNeedsFirstName.TabIndex = 8;
            // 
            // lblUserTelefone
            // 
            this.lblUserTelefone.Location = new System.Drawing.Point(5, 81);
            this.lblUserTelefone.Name = "lblUserTelefone";
            this.lblUserTelefone.Size = new System.Drawing.Size(36, 13);
            this.lblUserTelefone.TabIndex = 7;
            this.lblUserTelefone.Text = "Telefon";
            // 
            // txtUserTelefone
            // 
            this.txtUserTelefone.Location = new System.Drawing.Point(100, 78);
            this.txtUserTelefone.Name = "txtUserTelefone";
            this.txtUserTelefone.Size = new System.Drawing.Size(230, 20);
            this.txtUserTelefone.TabIndex = 6;
            // 
            // lblUserEmail
            // 
            this.lblUserEmail.Location = new System.Drawing.Point(5, 55);
            this.lblUserEmail.Name = "lblUserEmail";
            this.lblUserEmail.Size = new System.Drawing.Size(24, 13);
            this.lblUserEmail.TabIndex = 5;
            this.lblUserEmail.Text = "Email";
            // 
            // txtUserEmail
            // 
            this.txtUserEmail.Location = new System.Drawing.Point(100, 52);
            this.txtUserEmail.Name = "txtUserEmail";
            this.txtUserEmail.Size = new System.Drawing.Size(580, 20);
            this.txtUserEmail.TabIndex = 4;
            // 
            // lblUserLastName
            // 
            this.lblUserLastName.Location = new System.Drawing.Point(355, 29);
            this.lblUserLastName.Name = "lblUserLastName";
            this.lblUserLastName.Size = new System.Drawing.Size(50, 13);
            this.lblUserLastName.TabIndex = 3;
            this.lblUserLastName.Text = "Nachname";
            // 
            // txtUserLastName
            // 
            this.txtUserLastName.Location = new System.Drawing.Point(435, 26);
            this.txtUserLastName.Name = "txtUserLastName";
            this.txtUserLastName.Size = new System.Drawing.Size(245, 20);
            this.txtUserLastName.TabIndex = 2;
            // 
            // lblUserFirstName
            // 
            this.lblUserFirstName.Location = new System.Drawing.Point(5, 29);
            this.lblUserFirstName.Name = "lblUserFirstName";
            this.lblUserFirstName.Size = new System.Drawing.Size(42, 13);
            this.lblUserFirstName.TabIndex = 1;
            this.lblUserFirstName.Text = "Vorname";
            // 
            // txtUserFirstName
            // 
            this.txtUserFirstName.Location = new System.Drawing.Point(100, 26);
            this.txtUserFirstName.Name = "txtUserFirstName";
            this.txtUserFirstName.Size = new System.Drawing.Size(230, 20);
            this.txtUserFirstName.TabIndex = 0;
            // 
            // pnlFooter
            // 
            this.pnlFooter.Appearance.BackColor = System.Drawing.Color.Silver;
            this.pnlFooter.Appearance.Options.UseBackColor = true;
            this.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pnlFooter.Controls.Add(this.cmdSave);
            this.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlFooter.Location = new System.Drawing.Point(0, 431);
            this.pnlFooter.Name = "pnlFooter";
            this.pnlFooter.Size = new System.Drawing.Size(725, 32);
            this.pnlFooter.TabIndex = 7;
            // 
            // cmdSave
            // 
            this.cmdSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdSave.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("cmdSave.ImageOptions.SvgImage")));
            this.cmdSave.ImageOptions.SvgImageSize = new System.Drawing.Size(16, 16);
            this.cmdSave.Location = new System.Drawing.Point(611, 3);
            this.cmdSave.Name = "cmdSave";
            this.cmdSave.Size = new System.Drawing.Size(111, 26);
            this.cmdSave.TabIndex = 0;
            this.cmdSave.Text = "Speichern";
            this.cmdSave.Click += new System.EventHandler(this.cmdSave_Click);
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
            this.pnlHeader.Size = new System.Drawing.Size(725, 32);
            this.pnlHeader.TabIndex = 22;
            // 
            // picInfo
            // 
            this.picInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.picInfo.EditValue = ((object)(resources.GetObject("picInfo.EditValue")));
            this.picInfo.Location = new System.Drawing.Point(698, 3);
            this.picInfo.Name = "picInfo";
            this.picInfo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picInfo.Properties.Appearance.Options.UseBackColor = true;
            this.picInfo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picInfo.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picInfo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picInfo.Size = new System.Drawing.Size(24, 24);
            this.picInfo.TabIndex = 22;
            this.picInfo.ToolTip = resources.GetString("picInfo.ToolTip");
            this.picInfo.Visible = false;
            // 
            // picHeader
            // 
            this.picHeader.EditValue = global::Produktassistent.Properties.Resources.user_id_ok_24px;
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
            this.lblHeader.Size = new System.Drawing.Size(113, 23);
            this.lblHeader.TabIndex = 0;
            this.lblHeader.Text = "Nutzerdaten";
            // 
            // CustomerInformationControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlHeader);
            this.Controls.Add(this.pnlFooter);
            this.Controls.Add(this.grpUserData);
            this.Controls.Add(this.grpAddress);
            this.Controls.Add(this.grpCustomer);
            this.Name = "CustomerInformationControl";
            this.Size = new System.Drawing.Size(725, 463);
            ((System.ComponentModel.ISupportInitialize)(this.grpCustomer)).EndInit();
            this.grpCustomer.ResumeLayout(false);
            this.grpCustomer.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsCustomerId.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCompany.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCustomerName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtCustomerId.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpAddress)).EndInit();
            this.grpAddress.ResumeLayout(false);
            this.grpAddress.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtCity.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtPostCode.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtStreet.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAddressName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpUserData)).EndInit();
            this.grpUserData.ResumeLayout(false);
            this.grpUserData.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsEmail.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsLastName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNeedsFirstName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserTelefone.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserEmail.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserLastName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtUserFirstName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlFooter)).EndInit();
            this.pnlFooter.ResumeLayout(false);
            this.pnlHeader.ResumeLayout(false);
            this.pnlHeader.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevExpress.XtraEditors.GroupControl grpCustomer;
        private DevExpress.XtraEditors.LabelControl lblCustomerId;
        private DevExpress.XtraEditors.TextEdit txtCustomerId;
        private DevExpress.XtraEditors.LabelControl lblCustomerName;
        private DevExpress.XtraEditors.TextEdit txtCustomerName;
        private DevExpress.XtraEditors.LabelControl lblCompany;
        private DevExpress.XtraEditors.TextEdit txtCompany;
        private DevExpress.XtraEditors.GroupControl grpAddress;
        private DevExpress.XtraEditors.TextEdit txtCity;
        private DevExpress.XtraEditors.LabelControl lblPostCode;
        private DevExpress.XtraEditors.TextEdit txtPostCode;
        private DevExpress.XtraEditors.LabelControl lblAddressStreet;
        private DevExpress.XtraEditors.TextEdit txtStreet;
        private DevExpress.XtraEditors.LabelControl lblAddressName;
        private DevExpress.XtraEditors.TextEdit txtAddressName;
        private DevExpress.XtraEditors.GroupControl grpUserData;
        private DevExpress.XtraEditors.LabelControl lblUserEmail;
        private DevExpress.XtraEditors.TextEdit txtUserEmail;
        private DevExpress.XtraEditors.LabelControl lblUserLastName;
        private DevExpress.XtraEditors.TextEdit txtUserLastName;
        private DevExpress.XtraEditors.LabelControl lblUserFirstName;
        private DevExpress.XtraEditors.TextEdit txtUserFirstName;
        private DevExpress.XtraEditors.LabelControl lblUserTelefone;
        private DevExpress.XtraEditors.TextEdit txtUserTelefone;
        private DevExpress.XtraEditors.PanelControl pnlFooter;
        private DevExpress.XtraEditors.SimpleButton cmdSave;
        private DevExpress.XtraEditors.PictureEdit picNeedsCustomerId;
        private DevExpress.XtraEditors.PictureEdit picNeedsEmail;
        private DevExpress.XtraEditors.PictureEdit picNeedsLastName;
        private DevExpress.XtraEditors.PictureEdit picNeedsFirstName;
        private System.Windows.Forms.Panel pnlHeader;
        private DevExpress.XtraEditors.PictureEdit picInfo;
        private DevExpress.XtraEditors.PictureEdit picHeader;
        private System.Windows.Forms.Label lblHeader;
    }
}
