/*
 * Binds the settings page's editors to an EditSettingsViewModel and passes the folder button and
 * the save button on to it. SetBindings has to run before the page is used, because both click
 * handlers call into vm. Dispose cleans up the bindings only when vm was set. The save button's
 * Enabled follows HasChanges.
 */
using System;
using System.Windows.Forms;

namespace Produktassistent.Settings
{
    /// <summary>
    /// The settings page: the portal address, the downloads folder and the administrator account
    /// that setups and the licence update may run under.
    /// </summary>
    public partial class EditSettingsControl : UserControl
    {
        private EditSettingsViewModel vm;

        public EditSettingsControl()
        {
            InitializeComponent();
        }

        public void SetBindings(EditSettingsViewModel vm)
        {
            // Rejects null at once, so vm is set before any binding or click handler can use it.
            this.vm = vm ?? throw new ArgumentNullException(nameof(vm));

            txtApiBaseUrl.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.ApiBaseUrl), false, DataSourceUpdateMode.OnPropertyChanged));
            txtDownloadsFolder.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.DownloadsFolder), false, DataSourceUpdateMode.OnPropertyChanged));
            txtAdminUser.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.AdminUser), false, DataSourceUpdateMode.OnPropertyChanged));
            txtAdminPassword.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.AdminPassword), false, DataSourceUpdateMode.OnPropertyChanged));
            chkRunSetupsAsAdmin.DataBindings.Add(new PropertyBinding(this, nameof(CheckBox.Checked), vm, nameof(vm.RunSetupsAsAdmin), false, DataSourceUpdateMode.OnPropertyChanged));
            chkRunLicensingAsAdmin.DataBindings.Add(new PropertyBinding(this, nameof(CheckBox.Checked), vm, nameof(vm.RunLicensingAsAdmin), false, DataSourceUpdateMode.OnPropertyChanged));
            cmdSave.DataBindings.Add(new PropertyBinding(this, nameof(Enabled), vm, nameof(vm.HasChanges)));
        }

        private void txtDownloadsFolder_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e)
        {
            // Every button of the folder editor starts the folder choice; the handler never checks
            // which button in e was pressed.
            vm.SelectDownloadsFolder();
        }

        private void cmdSave_Click(object sender, EventArgs e)
        {
            vm.SaveChanges();
        }

        protected override void Dispose(bool disposing)
        {
            // The bindings are cleaned up only when SetBindings ran; a page disposed without being
            // bound skips this step.
            if (vm != null)
                PropertyBinding.CleanupBindings(this);
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
    }
}
