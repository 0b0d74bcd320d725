/*
 * Backs a form for editing customer and user details. Edits go to a copy of
 * Globals.CustomerSettings, or to a blank record, so the shared settings stay unchanged until a
 * save. Each setter ignores an unchanged value, writes to the copy and calls OnSettingsEdited;
 * setters of required fields also refresh their Needs flag. SaveChangesAsync writes the file on a
 * worker thread, publishes the saved object to Globals and continues editing a fresh copy.
 */
using System;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using ViewModels;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Settings.Customer
{
    public class CustomerInformationViewModel : ViewModelBase
    {
        /// <summary>
        /// Used only when a save fails, to get the exception handler and the localized error title.
        /// </summary>
        private IProductAssistantServices services;

        private CustomerInformation currentCustomerSettings;

        public CustomerInformationViewModel(IProductAssistantServices services)
        {
            this.services = services ?? throw new ArgumentNullException(nameof(services));

            // With no stored settings the blank record has CustomerId 0, so CanSave stays false
            // until an id is entered.
            currentCustomerSettings = Globals.CustomerSettings?.Copy() ?? new CustomerInformation();
        }

        public int CustomerId
        {
            get => currentCustomerSettings.CustomerId;
            set
            {
                if (currentCustomerSettings.CustomerId == value) return;

                currentCustomerSettings.CustomerId = value;
                OnSettingsEdited();
                // NeedsCustomerId depends on the id, so it is raised too; setting 0 turns it back
                // to true.
                OnPropertyChanged(nameof(NeedsCustomerId));
            }
        }

        public string Company
        {
            get => currentCustomerSettings.Company;
            set
            {
                if (string.Equals(currentCustomerSettings.Company, value)) return;
                currentCustomerSettings.Company = value;

                OnSettingsEdited();
            }
        }

        public string Name
        {
            get => currentCustomerSettings.Name;
            set
            {
                if (string.Equals(currentCustomerSettings.Name, value)) return;
                currentCustomerSettings.Name = value;

                OnSettingsEdited();
            }
        }

        public string AddressCity
        {
            get => currentCustomerSettings.AddressCity;
            set
            {
                if (string.Equals(currentCustomerSettings.AddressCity, value)) return;
                currentCustomerSettings.AddressCity = value;

                OnSettingsEdited();
            }
        }

        public string AddressName
        {
            get => currentCustomerSettings.AddressName;
            set
            {
                if (string.Equals(currentCustomerSettings.AddressName, value)) return;
                currentCustomerSettings.AddressName = value;

                OnSettingsEdited();
            }
        }

        public string AddressPostCode
        {
            get => currentCustomerSettings.AddressPostCode;
            set
            {
                // The comparison uses the result of GetCuttedString(value, 5). An input that
                // yields the already stored value therefore raises no change.
                value = GetCuttedString(value, 5);
                if (string.Equals(currentCustomerSettings.AddressPostCode, value)) return;
                currentCustomerSettings.AddressPostCode = value;

                OnSettingsEdited();
            }
        }

        public string AddressStreet
        {
            get => currentCustomerSettings.AddressStreet;
            set
            {
                if (string.Equals(currentCustomerSettings.AddressStreet, value)) return;
                currentCustomerSettings.AddressStreet = value;

                OnSettingsEdited();
            }
        }

        public string UserFirstName
        {
            get => currentCustomerSettings.UserFirstName;
            set
            {
                if (string.Equals(currentCustomerSettings.UserFirstName, value)) return;
                currentCustomerSettings.UserFirstName = value;

                OnSettingsEdited();
                OnPropertyChanged(nameof(NeedsUserFirstName));
            }
        }

        public string UserLastName
        {
            get => currentCustomerSettings.UserLastName;
            set
            {
                if (string.Equals(currentCustomerSettings.UserLastName, value)) return;
                currentCustomerSettings.UserLastName = value;

                OnSettingsEdited();
                OnPropertyChanged(nameof(NeedsUserLastName));
            }
        }

        public string UserEmail
        {
            get => currentCustomerSettings.UserEmail;
            set
            {
                if (string.Equals(currentCustomerSettings.UserEmail, value)) return;
                currentCustomerSettings.UserEmail = value;

                OnSettingsEdited();
                OnPropertyChanged(nameof(NeedsUserEmail));
            }
        }

        public string UserTelefone
        {
            get => currentCustomerSettings.UserTelefone;
            set
            {
                if (string.Equals(currentCustomerSettings.UserTelefone, value)) return;
                currentCustomerSettings.UserTelefone = value;

                OnSettingsEdited();
            }
        }

        /// <summary>
        /// Each Needs flag is true while its required field is missing. An id of 0 counts as
        /// missing, and so does a name or email that is only whitespace.
        /// </summary>
        public bool NeedsCustomerId => currentCustomerSettings.CustomerId == 0;

        public bool NeedsUserFirstName => string.IsNullOrWhiteSpace(currentCustomerSettings.UserFirstName);

        public bool NeedsUserLastName => string.IsNullOrWhiteSpace(currentCustomerSettings.UserLastName);

        public bool NeedsUserEmail => string.IsNullOrWhiteSpace(currentCustomerSettings.UserEmail);

        /// <summary>
        /// CallerMemberName supplies the setter's property name, so an edit made through the
        /// Company setter raises "Company", then CanSave.
        /// </summary>
        private void OnSettingsEdited([CallerMemberName] string propertyName = null)
        {
            HasChanges = true;
            OnPropertyChanged(propertyName);
            OnPropertyChanged(nameof(CanSave));
        }

        public bool CanSave
        {
            get
            {
                // Example: id 1234, both names, an email and HasChanges true give true; an email
                // of "  " or an id of 0 gives false. An unedited form cannot be saved either,
                // because HasChanges is false.
                return currentCustomerSettings.CustomerId != 0
                    && !string.IsNullOrWhiteSpace(currentCustomerSettings.UserFirstName)
                    && !string.IsNullOrWhiteSpace(currentCustomerSettings.UserLastName)
                    && !string.IsNullOrWhiteSpace(currentCustomerSettings.UserEmail)
                    && HasChanges;
            }
        }

        public async Task SaveChangesAsync()
        {
            // Returns silently, so a command bound to this does nothing while the form is
            // incomplete or unchanged.
            if (!CanSave) return;

            try
            {
                // Raised before any work and lowered in finally, so the busy count returns to its
                // old value even when saving throws.
                BusyOperations++;

                // Runs the file write on a worker thread so the calling thread is not blocked by
                // disk access.
                await Task.Run(() =>
                {
                    CustomerInformationSerializer.SaveSettingsToDefaultPath(currentCustomerSettings);
                });

                // Globals takes the saved instance. The view model then edits a new copy, so later
                // unsaved edits cannot alter the object now held by Globals.
                Globals.CustomerSettings = currentCustomerSettings;
                currentCustomerSettings = currentCustomerSettings.Copy();

                // Resetting HasChanges makes CanSave false until the next edit, and the
                // notification updates bound controls.
                HasChanges = false;
                OnPropertyChanged(nameof(CanSave));
            }
            catch (Exception ex)
            {
                // Without a handler the error is dropped; HasChanges stays true, so the user can
                // try again.
                var exceptionHandler = services.GetExceptionHandler();
                if (exceptionHandler is null) return;

                // The title is null if there is no localization service.
                exceptionHandler.HandleException(services.GetLocalizationService()?.ErrorSavingData, ex);
            }
            finally
            {
                BusyOperations--;
            }
        }
    }
}
