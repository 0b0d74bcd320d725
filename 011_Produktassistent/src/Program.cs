/*
 * Starts the WinForms application by loading the stored settings, or by asking the user to create
 * them when none can be read. It then replaces one outdated API base address, loads the customer
 * information and shows the main window, either directly or inside an impersonated logon of the
 * configured admin account. Settings and customer information are kept in Globals for the rest of
 * the program. When no settings exist after setup, the program ends without opening any window.
 */
using Produktassistent.Settings;
using Produktassistent.Settings.Customer;
using SimpleImpersonation;
using StringMethods;
using System;
using System.IO;
using System.Windows.Forms;

namespace Produktassistent
{
    /// <summary>
    /// Einstiegsklasse
    /// </summary>
    static class Program
    {
        /// <summary>
        /// Einstiegsmethode
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Both calls must run before any form is created, because
            // SetCompatibleTextRenderingDefault throws once a window exists.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            Globals.Settings = GetSettings();
            if (Globals.Settings == null)
            {
                CreateSettings();
            }

            // Null here means the user chose to quit during settings creation.
            if (Globals.Settings != null)
            {
                // A stored base address matching the old value is swapped for the new one and
                // saved at once, so the rewrite happens only once per settings file.
                if (Globals.Settings.ApiBaseUrl == "https://api.legacy-support.example/support/")
                {
                    Globals.Settings.ApiBaseUrl = "https://support-portal.example/support/";
                    SettingsSerializer.SaveSettingsToDefaultPath(Globals.Settings);
                }

                // Null is accepted here, because customer data may not exist yet.
                Globals.CustomerSettings = GetCustomerInformation();
                var admin = Globals.Settings?.Admin;
                // All four conditions must hold: an admin entry, a non-blank username and
                // password, and the RunSetupsAsUser flag.
                if (admin != null && !string.IsNullOrWhiteSpace(admin.Username) && !string.IsNullOrWhiteSpace(admin.Password) && admin.RunSetupsAsUser) // Admin-Anmeldedaten verhanden -> als administrator ausführen
                {
                    // The whole message loop runs inside the delegate, so the window stays open
                    // within the interactive logon of that account. The stored password is passed
                    // through Decrypt first.
                    Impersonation.RunAsUser(new UserCredentials(admin.Username, admin.Password.Decrypt()), LogonType.Interactive, () =>
                    {
                        Application.Run(GetMainWindow());
                    });

                }
                else // Keine Admin-Rechte, Programm starten
                {
                    Application.Run(GetMainWindow());
                }

            }

        }

        /// <summary>
        /// Gibt die neue Hauptwinwow zurück
        /// </summary>
        private static Form GetMainWindow()
        {
            // Every call builds a fresh 800×600 window centred on the screen.
            MainWindow mainWindow = new MainWindow(); 
            mainWindow.Height = 600;
            mainWindow.Width = 800;
            mainWindow.StartPosition = FormStartPosition.CenterScreen;
            return mainWindow;
        }

        /// <summary>
        /// Lädt die Einstellungen
        /// </summary>
        /// <returns>Einstellungen</returns>
        private static Settings.Settings GetSettings()
        {
            // A missing file returns null with no message, which makes Main start settings
            // creation. Any other error is shown first and then also returns null.
            try
            {
                return SettingsSerializer.GetSettingsFromDefaultPath();
            }
            catch (FileNotFoundException)
            {
                return null;
            }
            catch (Exception e) // Fehler beim Laden
            {
                MessageBox.Show("Fehler beim Laden der Einstellungen" + Environment.NewLine + e.Message, "Fehler beim Laden der Einstellungen", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }

        /// <summary>
        /// Legt die Einstellungen neu an
        /// </summary>
        private static void CreateSettings()
        {
            bool isCancel = false;
            // Repeats the settings dialog until settings are obtained or the user answers Yes to
            // quitting. Answering No asks for settings again.
            do
            {
                Globals.Settings = EditSettingsViewModel.GetNewSettings();
                SettingsSerializer.SaveSettingsToDefaultPath(Globals.Settings);
                if (Globals.Settings == null)
                {
                    isCancel = MessageBox.Show("Sie haben keine Einstellungen festgelegt. Möchten Sie das Programm beenden?", "Programm beenden", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
                }
            }
            while (Globals.Settings == null && isCancel == false);
        }

        /// <summary>
        /// Lädt die Nutzerdaten
        /// </summary>
        /// <returns>Nutzerdaten</returns>
        private static CustomerInformation GetCustomerInformation()
        {
            // Same pattern as GetSettings: a missing file gives null silently, while other errors
            // are shown before returning null.
            try
            {
                return CustomerInformationSerializer.GetSettingsFromDefaultPath();
            }
            catch (FileNotFoundException) // Keine Nutzerdaten vorhanden (noch) nicht -> ggfs Abfragen
            {
                return null;
            }
            catch (Exception e) // Sonstiger Fehler
            {
                MessageBox.Show("Fehler beim Laden der Nutzerdaten" + Environment.NewLine + e.Message, "Fehler beim Laden der Nutzerdaten", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }
    }
}
