/*
 * Lets a user enter or load SQL Server connection details, run a connection test whose results
 * fill a grid, and check or enable Service Broker, with every action forwarded to a
 * DatabaseToolsViewModel. SetBindings must run before any handler fires, since each handler reads
 * vm; it binds the text editors to the view model and subscribes to its PropertyChanged. Bindings
 * for each tab page are added the first time that page is selected. Dispose removes the bindings
 * only if a view model was set.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using Produktassistent.Properties;
using ViewModels.ProductAssistant;
using WinFormsHelpers;
using static DevExpressHelpers.GridViewExtensions;

namespace Produktassistent.Controls
{
    public partial class DatabaseToolsPage : UserControl
    {
        /// <summary>
        /// Null until SetBindings runs; Dispose checks it to decide whether there are bindings to
        /// clean up.
        /// </summary>
        private DatabaseToolsViewModel vm;
        /// <summary>
        /// Starts true to match the '*' PasswordChar the designer gives txtPassword.
        /// </summary>
        private bool passwordHidden = true;

        public DatabaseToolsPage()
        {
            InitializeComponent();
        }

        public void SetBindings(DatabaseToolsViewModel vm)
        {
            // Rejecting null here means a missing view model shows up at binding time rather than
            // in a later click or key handler.
            this.vm = vm ?? throw new ArgumentNullException(nameof(vm));
            
            cmdLoadFromEnvironment.DataBindings.Add(new PropertyBinding(this, nameof(Enabled), vm, nameof(vm.CanLoadConnectionInfoFromEnvironmentFilePath)));
            prgLoading.DataBindings.Add(new PropertyBinding(this, nameof(Visible), vm, nameof(vm.IsBusy)));
            // The editors push values on every change (OnPropertyChanged), so the view model
            // already holds the typed text when Return in any field starts a check.
            txtDatabase.DataBindings.Add(new PropertyBinding(this, "Text", vm, nameof(vm.DatabaseName), true, DataSourceUpdateMode.OnPropertyChanged));
            txtEnvironmentFile.DataBindings.Add(new PropertyBinding(this, "Text", vm, nameof(vm.EnvironmentFilePath), true, DataSourceUpdateMode.OnPropertyChanged));
            txtPassword.DataBindings.Add(new PropertyBinding(this, "Text", vm, nameof(vm.Password), true, DataSourceUpdateMode.OnPropertyChanged));
            txtServer.DataBindings.Add(new PropertyBinding(this, "Text", vm, nameof(vm.Server), true, DataSourceUpdateMode.OnPropertyChanged));
            txtUser.DataBindings.Add(new PropertyBinding(this, "Text", vm, nameof(vm.User), true, DataSourceUpdateMode.OnPropertyChanged));
            // Only IsServiceBrokerEnabled is handled here; the checkbox caption and colour are not
            // bound, so UpdateServiceBrokerState sets them by hand.
            vm.PropertyChanged += HandlePropertyChanged;
            // Binds whichever page is selected now (the designer selects the connection test
            // page); the other page is bound on its first selection.
            BindSelectedTabPaneTab();
        }

        private void HandlePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(vm.IsServiceBrokerEnabled))
            {
                UpdateServiceBrokerState();
            }
        }
        #region InputControls
        
        private void txtPassword_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            // '\0' turns masking off. Flipping the flag afterwards keeps the two in step: on the
            // first click, hidden is true, so the char becomes '\0' and the flag becomes false.
            txtPassword.Properties.PasswordChar = passwordHidden ? '\0' : '*';
            passwordHidden = !passwordHidden;
        }

        private async void ConnectionInputField_KeyDown(object sender, KeyEventArgs e)
        {
            // Shared by the server, database, user and password editors; only Return starts a
            // check.
            if (e.KeyCode == Keys.Return)
                await vm.CheckDatabaseConnectionAsync();
        }

        private void txtEnvironmentFile_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            // The ellipsis button of the file editor calls a different view model method than
            // cmdLoadFromEnvironment below.
            vm.LoadConnectionInfoFromEnvironmentFile();
        }

        private void cmdLoadFromEnvironment_Click(object sender, EventArgs e)
        {
            // The button's Enabled state follows CanLoadConnectionInfoFromEnvironmentFilePath,
            // bound in SetBindings.
            vm.LoadConnectionFromEnvironmentFilePath();
        }

        #endregion

        private void BindSelectedTabPaneTab()
        {
            var tabPage = tabPane.SelectedPage;

            if (tabPage == tabPageConnectionTest)
                SetTestResultsPageBindings();
            else if (tabPage == tabPageEnableServiceBroker)
                SetServiceBrokerPageBindings();
        }

        private void tabPane_SelectedPageChanged(object sender, SelectedPageChangedEventArgs e)
        {
            BindSelectedTabPaneTab();
        }


        private void SetTestResultsPageBindings()
        {
            // No bindings yet means this page has not been bound; the check keeps a second set of
            // bindings from being added on each revisit.
            if (grdTestResults.DataBindings.Count == 0)
            {
                grdTestResults.DataBindings.Add(new PropertyBinding(this, "DataSource", vm, nameof(vm.TestResults)));
                cmdCheckConnection.DataBindings.Add(new PropertyBinding(this, nameof(Enabled), vm, nameof(vm.CanCheckDatabaseConnection)));
            }
        }

        private async void cmdCheckConnection_Click(object sender, EventArgs e)
        {
            await vm.CheckDatabaseConnectionAsync();
        }

        #region Grid Events
        private void grdViewTestResults_CustomDrawCell(object sender, RowCellCustomDrawEventArgs e)
        {
            // Only the message cell is coloured: light green for a passed test, salmon for a
            // failed one.
            if (e.Column != colTestMessage)
                return;
            
            var testResult = e.GetRowData<ConnectionTestResult>();
            
            e.Appearance.BackColor = testResult.WasSuccessfull ? Color.LightGreen : Color.Salmon;
        }

        private void grdViewTestResults_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
        {
            // Fills the unbound icon column; the cast expects every row to be a
            // ConnectionTestResult.
            var testResult = (ConnectionTestResult) e.Row;
            e.Value = testResult.WasSuccessfull ? Resources.button_ok : Resources.button_cancel;
        }
        #endregion

        #region ServiceBroker State



        private void SetServiceBrokerPageBindings()
        {
            // Same first-visit guard as the test page, keyed on the check button's bindings.
            if (cmdCheckServiceBrokerState.DataBindings.Count == 0)
            {
                cmdCheckServiceBrokerState.Bind(this, nameof(Enabled), vm, nameof(vm.IsNotBusy));
                cmdCheckServiceBrokerState.Bind(this, nameof(Visible), vm, nameof(vm.CanCheckDatabaseConnection));
                chkServiceBrokerState.Bind(this, nameof(Visible), vm, nameof(vm.ServiceBrokerStateLoaded));
                cmdEnableServiceBroker.Bind(this, nameof(Enabled), vm, nameof(vm.IsNotBusy));
                // The enable button stays visible until the state is loaded and shows Service
                // Broker as enabled.
                cmdEnableServiceBroker.Bind(this, nameof(Visible), vm, nameof(vm.IsServiceBrokerDisabledOrNotLoaded));
            }
        }

        private async void cmdCheckServiceBrokerState_Click(object sender, EventArgs e)
        {
            await vm.LoadServiceBrokerStateAsync();
        }

        private async void cmdEnableServiceBroker_Click(object sender, EventArgs e)
        {
            // Enabling runs only when the user answers Yes; No leaves the database untouched.
            if (MessageBox.Show(
                    @"Wenn der Produktassistent keinen exklusiven Zugriff auf die Datenbank hat, wird das aktivieren fehlschlagen. Wir empfehlen dafür den SQL-Server Agent Dienst kurzzeitig stoppen, um weitere Zugriffe zu verhindern. Wollen sie fortfahren?",
                    @"Service-Broker aktivieren", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) ==
                                DialogResult.Yes)
            {
                await vm.EnableServiceBrokerAsync();
            }
        }

        private void UpdateServiceBrokerState()
        {
            // Checked selects between the running and stopped images set in the designer.
            chkServiceBrokerState.Checked = vm.IsServiceBrokerEnabled;
            if (vm.IsServiceBrokerEnabled)
            {
                chkServiceBrokerState.Text = "Service Broker ist aktiviert";
                chkServiceBrokerState.ForeColor = Color.Green;
            }
            else
            {
                chkServiceBrokerState.Text = "Service Broker ist deaktiviert";
                chkServiceBrokerState.ForeColor = Color.DarkRed;
            }
        }
        #endregion
        protected override void Dispose(bool disposing)
        {
            // Bindings exist only after SetBindings, so cleanup is skipped when no view model was
            // set.
            if(vm != null)
                PropertyBinding.CleanupBindings(this);
            
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
