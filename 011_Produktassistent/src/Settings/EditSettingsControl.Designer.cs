using System.ComponentModel;

namespace Produktassistent.Settings
{
    partial class EditSettingsControl
    {
        private IContainer components = null;

        #region Vom Komponenten-Designer generierter Code

        private void InitializeComponent()
        {
            DevExpress.XtraEditors.Controls.EditorButtonImageOptions editorButtonImageOptions1 = new DevExpress.XtraEditors.Controls.EditorButtonImageOptions();
            this.grpPortal = new DevExpress.XtraEditors.GroupControl();
            this.lblApiBaseUrl = new DevExpress.XtraEditors.LabelControl();
            this.txtApiBaseUrl = new DevExpress.XtraEditors.TextEdit();
            this.lblDownloadsFolder = new DevExpress.XtraEditors.LabelControl();
            this.txtDownloadsFolder = new DevExpress.XtraEditors.ButtonEdit();
            this.grpAdmin = new DevExpress.XtraEditors.GroupControl();
            this.lblAdminUser = new DevExpress.XtraEditors.LabelControl();
            this.txtAdminUser = new DevExpress.XtraEditors.TextEdit();
            this.lblAdminPassword = new DevExpress.XtraEditors.LabelControl();
            this.txtAdminPassword = new DevExpress.XtraEditors.TextEdit();
            this.chkRunSetupsAsAdmin = new DevExpress.XtraEditors.CheckEdit();
            this.chkRunLicensingAsAdmin = new DevExpress.XtraEditors.CheckEdit();
            this.cmdSave = new DevExpress.XtraEditors.SimpleButton();
            this.grpPortal.SuspendLayout();
            this.grpAdmin.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtApiBaseUrl.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDownloadsFolder.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAdminUser.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAdminPassword.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkRunSetupsAsAdmin.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkRunLicensingAsAdmin.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // grpPortal
            // 
            this.grpPortal.Controls.Add(this.lblApiBaseUrl);
            this.grpPortal.Controls.Add(this.txtApiBaseUrl);
            this.grpPortal.Controls.Add(this.lblDownloadsFolder);
            this.grpPortal.Controls.Add(this.txtDownloadsFolder);
            this.grpPortal.Location = new System.Drawing.Point(12, 12);
            this.grpPortal.Name = "grpPortal";
            this.grpPortal.Size = new System.Drawing.Size(480, 110);
            this.grpPortal.TabIndex = 0;
            this.grpPortal.Text = "Support-Portal";
            // 
            // lblApiBaseUrl
            // 
            this.lblApiBaseUrl.Location = new System.Drawing.Point(10, 30);
            this.lblApiBaseUrl.Name = "lblApiBaseUrl";
            this.lblApiBaseUrl.Text = "Adresse";
            // 
            // txtApiBaseUrl
            // 
            this.txtApiBaseUrl.Location = new System.Drawing.Point(130, 27);
            this.txtApiBaseUrl.Name = "txtApiBaseUrl";
            this.txtApiBaseUrl.Size = new System.Drawing.Size(336, 20);
            this.txtApiBaseUrl.TabIndex = 0;
            // 
            // lblDownloadsFolder
            // 
            this.lblDownloadsFolder.Location = new System.Drawing.Point(10, 66);
            this.lblDownloadsFolder.Name = "lblDownloadsFolder";
            this.lblDownloadsFolder.Text = "Download-Ordner";
            // 
            // txtDownloadsFolder
            // 
            this.txtDownloadsFolder.Location = new System.Drawing.Point(130, 63);
            this.txtDownloadsFolder.Name = "txtDownloadsFolder";
            this.txtDownloadsFolder.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis, "", -1, true, true, false, editorButtonImageOptions1, new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), null, null, null, null, "", null, null, DevExpress.Utils.ToolTipAnchor.Default)});
            this.txtDownloadsFolder.Size = new System.Drawing.Size(336, 20);
            this.txtDownloadsFolder.TabIndex = 1;
            this.txtDownloadsFolder.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.txtDownloadsFolder_ButtonClick);
            // 
            // grpAdmin
            // 
            this.grpAdmin.Controls.Add(this.lblAdminUser);
            this.grpAdmin.Controls.Add(this.txtAdminUser);
            this.grpAdmin.Controls.Add(this.lblAdminPassword);
            this.grpAdmin.Controls.Add(this.txtAdminPassword);
            this.grpAdmin.Controls.Add(this.chkRunSetupsAsAdmin);
            this.grpAdmin.Controls.Add(this.chkRunLicensingAsAdmin);
            this.grpAdmin.Location = new System.Drawing.Point(12, 134);
            this.grpAdmin.Name = "grpAdmin";
            this.grpAdmin.Size = new System.Drawing.Size(480, 160);
            this.grpAdmin.TabIndex = 1;
            this.grpAdmin.Text = "Administrator-Konto";
            // 
            // lblAdminUser
            // 
            this.lblAdminUser.Location = new System.Drawing.Point(10, 30);
            this.lblAdminUser.Name = "lblAdminUser";
            this.lblAdminUser.Text = "Benutzer";
            // 
            // txtAdminUser
            // 
            this.txtAdminUser.Location = new System.Drawing.Point(130, 27);
            this.txtAdminUser.Name = "txtAdminUser";
            this.txtAdminUser.Size = new System.Drawing.Size(336, 20);
            this.txtAdminUser.TabIndex = 0;
            // 
            // lblAdminPassword
            // 
            this.lblAdminPassword.Location = new System.Drawing.Point(10, 62);
            this.lblAdminPassword.Name = "lblAdminPassword";
            this.lblAdminPassword.Text = "Passwort";
            // 
            // txtAdminPassword
            // 
            this.txtAdminPassword.Location = new System.Drawing.Point(130, 59);
            this.txtAdminPassword.Name = "txtAdminPassword";
            this.txtAdminPassword.Properties.PasswordChar = '*';
            this.txtAdminPassword.Size = new System.Drawing.Size(336, 20);
            this.txtAdminPassword.TabIndex = 1;
            // 
            // chkRunSetupsAsAdmin
            // 
            this.chkRunSetupsAsAdmin.Location = new System.Drawing.Point(130, 92);
            this.chkRunSetupsAsAdmin.Name = "chkRunSetupsAsAdmin";
            this.chkRunSetupsAsAdmin.Properties.Caption = "Programm und Setups als dieser Benutzer ausführen";
            this.chkRunSetupsAsAdmin.Size = new System.Drawing.Size(336, 20);
            this.chkRunSetupsAsAdmin.TabIndex = 2;
            // 
            // chkRunLicensingAsAdmin
            // 
            this.chkRunLicensingAsAdmin.Location = new System.Drawing.Point(130, 122);
            this.chkRunLicensingAsAdmin.Name = "chkRunLicensingAsAdmin";
            this.chkRunLicensingAsAdmin.Properties.Caption = "Lizenzaktualisierung als dieser Benutzer ausführen";
            this.chkRunLicensingAsAdmin.Size = new System.Drawing.Size(336, 20);
            this.chkRunLicensingAsAdmin.TabIndex = 3;
            // 
            // cmdSave
            // 
            this.cmdSave.ImageOptions.Image = global::Produktassistent.Properties.Resources.button_ok;
            this.cmdSave.Location = new System.Drawing.Point(372, 306);
            this.cmdSave.Name = "cmdSave";
            this.cmdSave.Size = new System.Drawing.Size(120, 28);
            this.cmdSave.TabIndex = 2;
            this.cmdSave.Text = "Speichern";
            this.cmdSave.Click += new System.EventHandler(this.cmdSave_Click);
            // 
            // EditSettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpPortal);
            this.Controls.Add(this.grpAdmin);
            this.Controls.Add(this.cmdSave);
            this.Name = "EditSettingsControl";
            this.Size = new System.Drawing.Size(510, 350);
            this.grpPortal.ResumeLayout(false);
            this.grpAdmin.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.txtApiBaseUrl.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtDownloadsFolder.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAdminUser.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAdminPassword.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkRunSetupsAsAdmin.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkRunLicensingAsAdmin.Properties)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraEditors.GroupControl grpPortal;
        private DevExpress.XtraEditors.LabelControl lblApiBaseUrl;
        private DevExpress.XtraEditors.TextEdit txtApiBaseUrl;
        private DevExpress.XtraEditors.LabelControl lblDownloadsFolder;
        private DevExpress.XtraEditors.ButtonEdit txtDownloadsFolder;
        private DevExpress.XtraEditors.GroupControl grpAdmin;
        private DevExpress.XtraEditors.LabelControl lblAdminUser;
        private DevExpress.XtraEditors.TextEdit txtAdminUser;
        private DevExpress.XtraEditors.LabelControl lblAdminPassword;
        private DevExpress.XtraEditors.TextEdit txtAdminPassword;
        private DevExpress.XtraEditors.CheckEdit chkRunSetupsAsAdmin;
        private DevExpress.XtraEditors.CheckEdit chkRunLicensingAsAdmin;
        private DevExpress.XtraEditors.SimpleButton cmdSave;
    }
}
