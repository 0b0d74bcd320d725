/*
 * Binds the customer, address and user fields, the save button and four warning icons to a
 * CustomerInformationViewModel, then runs its asynchronous save behind an overlay. SetBindings
 * must run before the save button is clicked, because the click handler uses the view model it
 * stores. Typed values flow into the view model, and its flags decide which icons show and whether
 * saving is enabled.
 */
using CongaSupportModels;
using DevExpress.XtraGrid.Views.Grid;
using System;
using System.Windows.Forms;

namespace Produktassistent.Settings.Customer
{
    public partial class CustomerInformationControl : UserControl
    {
        /// <summary>
        /// Set only by SetBindings; cmdSave_Click calls SaveChangesAsync on it.
        /// </summary>
        private CustomerInformationViewModel vm;
        /// <summary>
        /// Handle from ShowOverlayForm, passed back to CloseOverlayForm so that the overlay opened
        /// for a save is the one closed.
        /// </summary>
        private DevExpress.XtraSplashScreen.IOverlaySplashScreenHandle splashHandle;

        public CustomerInformationControl()
        {
            InitializeComponent();
        }

        public void SetBindings(CustomerInformationViewModel vm)
        {
            // Throws on null before any binding is added, so no control is left half bound.
            this.vm = vm ?? throw new ArgumentNullException(nameof(vm));

            // These bindings take values from the view model: the button's Enabled follows
            // CanSave, and each icon's Visible follows its Needs flag.
            cmdSave.DataBindings.Add(new PropertyBinding(this, nameof(Enabled), vm, nameof(vm.CanSave)));
            picNeedsCustomerId.DataBindings.Add(new PropertyBinding(this, nameof(Visible), vm, nameof(vm.NeedsCustomerId)));
            picNeedsEmail.DataBindings.Add(new PropertyBinding(this, nameof(Visible), vm, nameof(vm.NeedsUserEmail)));
            picNeedsFirstName.DataBindings.Add(new PropertyBinding(this, nameof(Visible), vm, nameof(vm.NeedsUserFirstName)));
            picNeedsLastName.DataBindings.Add(new PropertyBinding(this, nameof(Visible), vm, nameof(vm.NeedsUserLastName)));

            // OnPropertyChanged writes each edit to the view model immediately, not only when the
            // field loses focus. Only the CustomerId binding passes true as the fourth argument.
            txtAddressName.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.AddressName), false, DataSourceUpdateMode.OnPropertyChanged));
            txtCity.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.AddressCity), false, DataSourceUpdateMode.OnPropertyChanged));
            txtCompany.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.Company), false, DataSourceUpdateMode.OnPropertyChanged));
            txtCustomerId.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.CustomerId), true, DataSourceUpdateMode.OnPropertyChanged));
            txtCustomerName.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.Name), false, DataSourceUpdateMode.OnPropertyChanged));
            txtPostCode.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.AddressPostCode), false, DataSourceUpdateMode.OnPropertyChanged));
            txtStreet.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.AddressStreet), false, DataSourceUpdateMode.OnPropertyChanged));

            txtUserEmail.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.UserEmail), false, DataSourceUpdateMode.OnPropertyChanged));
            txtUserFirstName.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.UserFirstName), false, DataSourceUpdateMode.OnPropertyChanged));
            txtUserLastName.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.UserLastName), false, DataSourceUpdateMode.OnPropertyChanged));
            txtUserTelefone.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(vm.UserTelefone), false, DataSourceUpdateMode.OnPropertyChanged));
        }

        private async void cmdSave_Click(object sender, EventArgs e)
        {
            // The overlay covers this control during the save, and the await keeps the UI thread
            // free to paint it.
            splashHandle = DevExpress.XtraSplashScreen.SplashScreenManager.ShowOverlayForm(this, new DevExpress.XtraSplashScreen.OverlayWindowOptions(false, false));
            await vm.SaveChangesAsync();
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseOverlayForm(splashHandle);
        }
    }
}
