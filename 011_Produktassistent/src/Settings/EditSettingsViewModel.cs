/*
 * Lets the settings editor change a working copy of the global settings and save it back. The
 * constructor clones Globals.Settings, or starts from defaults with HasChanges set if there is
 * none. Each property setter writes into that copy only when the value differs, then sets
 * HasChanges and raises a change notification for that property. SaveChanges writes the copy to
 * disk, publishes it as Globals.Settings and clones it again.
 */
using System;
using System.Windows.Forms;
using ViewModels.Services;

namespace Produktassistent.Settings
{
    public class EditSettingsViewModel : ViewModels.ViewModelBase
    {
        IServicesFactory services;
        /// <summary>
        /// Working copy owned by this view model; it is replaced by a fresh clone after every
        /// successful save.
        /// </summary>
        private Settings settings;

        public EditSettingsViewModel(Settings settings, ViewModels.Services.IServicesFactory services)
        {
            this.services = services ?? throw new ArgumentNullException(nameof(services));

            // Cloning keeps edits off the shared Globals.Settings until SaveChanges runs; a null
            // global yields null here.
            this.settings = Globals.Settings?.Clone();

            if (this.settings == null)
            {
                this.settings = GetNewSettings();
                // These defaults have never been saved, so the editor starts dirty and a save
                // persists them.
                HasChanges = true;
            }
        }

        public static Settings GetNewSettings()
            => new Settings()
            {
                ApiBaseUrl = "https://portal.example/support/",
                DownloadsFolder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "conga", "Downloads")
            };

        public string ApiBaseUrl
        {
            get { return settings.ApiBaseUrl; }
            set
            {
                if (!string.Equals(settings.ApiBaseUrl, value))
                {
                    settings.ApiBaseUrl = value;
                    OnSettingsEdited();
                }
            }
        }
        public string DownloadsFolder
        {
            get { return settings.DownloadsFolder; }
            set
            {
                if (!string.Equals(settings.DownloadsFolder, value))
                {
                    settings.DownloadsFolder = value;
                    OnSettingsEdited();
                }
            }
        }
        /// <summary>
        /// CallerMemberName fills propertyName with the calling setter's property name, e.g.
        /// ApiBaseUrl, so each setter calls this with no argument.
        /// </summary>
        private void OnSettingsEdited(
            [System.Runtime.CompilerServices.CallerMemberName]
            string propertyName = null)
        {
            HasChanges = true;
            OnPropertyChanged(propertyName);
        }

        public string AdminPassword
        {
            // The stored password is encrypted; the view reads and compares the decrypted text.
            get => StringMethods.Encryption.Decrypt(settings.Admin.Password);
            set
            {
                // The comparison is on plaintext, so re-entering the same password writes nothing
                // and leaves HasChanges untouched.
                if (string.Equals(AdminPassword, value))
                    return;

                settings.Admin.Password = StringMethods.Encryption.Encrypt(value);
                OnSettingsEdited();
            }
        }

        public string AdminUser
        {
            get => settings.Admin.Username;
            set
            {
                if (string.Equals(settings.Admin.Username, value))
                    return;

                settings.Admin.Username = value;
                OnSettingsEdited();
            }
        }

        public bool RunSetupsAsAdmin
        {
            get => settings.Admin.RunSetupsAsUser;
            set
            {
                if (settings.Admin.RunSetupsAsUser == value)
                    return;

                settings.Admin.RunSetupsAsUser = value;
                OnSettingsEdited();
            }
        }

        public bool RunLicensingAsAdmin
        {
            get => settings.Admin.RunLicenseRefreshAsUser;
            set
            {
                if (settings.Admin.RunLicenseRefreshAsUser == value)
                    return;

                settings.Admin.RunLicenseRefreshAsUser = value;
                OnSettingsEdited();
            }
        }

        public void SelectDownloadsFolder()
        {
            using (var fbd = new FolderBrowserDialog())
            {
                // Cancelling the dialog leaves DownloadsFolder and HasChanges unchanged.
                if (fbd.ShowDialog() != DialogResult.OK)
                    return;

                DownloadsFolder = fbd.SelectedPath;
            }
        }

        public void SaveChanges()
        {
            try
            {
                SettingsSerializer.SaveSettingsToDefaultPath(settings);
                Globals.Settings = settings;
                // The saved instance is now shared as Globals.Settings, so further editing
                // continues on a new clone.
                settings = settings.Clone();
                HasChanges = false;
            }
            catch (Exception ex)
            {
                // A failed write leaves Globals.Settings and HasChanges as they were; the
                // null-conditional calls skip reporting when no handler or localization service is
                // available.
                services.GetExceptionHandler()?.HandleException(
                    services.GetLocalizationService()?.ErrorLoadingSettings, ex, nameof(SaveChanges));
            }
        }
    }
}
