/*
 * Exercises the Produktassistent WinForms program end to end. It starts Program.Main on a separate
 * STA thread and checks the settings file left behind, builds MainWindow directly to check menu
 * visibility and page switching, and drives the user-data and settings pages through private
 * editor fields reached by reflection before reading back what was saved. Each test gets a fresh
 * temporary working directory and cleared Globals, so no settings carry over between tests. The
 * shared xUnit collection keeps these tests from running in parallel, which matters because the
 * working directory, Globals and Application.OpenForms are process-wide.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using DevExpress.XtraBars.Navigation;
using Newtonsoft.Json.Linq;
using Produktassistent;
using Produktassistent.Settings;
using Produktassistent.Settings.Customer;
using Xunit;

namespace CsTests.Produktassistent
{
    /// <summary>
    /// The program keeps its files under the common documents folder, which Mono gives as the
    /// working directory; each test runs in a fresh one.
    /// </summary>
    [Collection("Produktassistent")]
    public class ProduktassistentTests : IDisposable
    {
        /// <summary>
        /// The start test expects the program to rewrite this old address, and only this exact
        /// spelling.
        /// </summary>
        private const string LegacyApiBaseUrl = "https://api.legacy-support.example/support/";
        /// <summary>
        /// Field initializers run before the constructor body, so these capture the process state
        /// before it is changed and Dispose can put it back.
        /// </summary>
        private readonly string previousDirectory = Environment.CurrentDirectory;
        private readonly SynchronizationContext previousContext = SynchronizationContext.Current;
        /// <summary>
        /// A unique folder per test instance, so a settings file written by one test cannot reach
        /// another.
        /// </summary>
        private readonly string directory = Path.Combine(Path.GetTempPath(), "produktassistent-" + Guid.NewGuid().ToString("N"));

        public ProduktassistentTests()
        {
            Directory.CreateDirectory(directory);
            Environment.CurrentDirectory = directory;
            // Globals is static and shared by every test, so it is cleared here to stop one test's
            // state leaking into the next.
            Globals.Settings = null;
            Globals.CustomerSettings = null;
            Globals.AccessToken = null;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = previousDirectory;
            // Creating WinForms controls on this thread can install a WinForms synchronization
            // context, so the earlier one is restored.
            SynchronizationContext.SetSynchronizationContext(previousContext);
            // The recursive delete also removes the settings and customer files the program wrote
            // below the folder.
            Directory.Delete(directory, true);
        }

        /// <summary>
        /// The settings path the program is expected to write to, which under Mono resolves inside
        /// the per-test working directory.
        /// </summary>
        private static string SettingsFile => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Conga", "Produktassistent", "Einstellungen.json");

        /// <summary>
        /// Reads a private instance field by name, for designer controls the forms do not expose. A
        /// misspelt name makes GetField return null, and the call then throws.
        /// </summary>
        private static T Field<T>(object owner, string name) =>
            (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);

        /// <summary>
        /// Runs Program.Main on its own UI thread until its main window has shown, then closes that
        /// window and any message box, so Main returns. Tells whether the main window opened.
        /// </summary>
        private static bool RunProgram()
        {
            // Main is not public, so it is found by reflection through the assembly that holds
            // MainWindow.
            var main = typeof(MainWindow).Assembly.GetType("Produktassistent.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
            Exception error = null;
            // Any exception from Main is caught here so it can be asserted as null on the test
            // thread instead of escaping on this thread.
            var thread = new Thread(() => { try { main.Invoke(null, null); } catch (Exception e) { error = e; } });
            // WinForms and DevExpress forms need a single-threaded apartment.
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            bool mainWindowShown = false;
            // Polls every half second for up to 60 seconds and stops early as soon as Main
            // returns.
            var deadline = DateTime.Now.AddSeconds(60);
            while (thread.IsAlive && DateTime.Now < deadline)
            {
                Thread.Sleep(500);
                // The list of open forms is copied because closing forms can change it while it is
                // being walked.
                foreach (var form in Application.OpenForms.Cast<Form>().ToList())
                {
                    // Once the main window has been seen visible, the flag stays true. From then
                    // on, every open form with a handle is asked to close on its own thread
                    // through BeginInvoke.
                    mainWindowShown |= form is MainWindow && form.Visible;
                    if (mainWindowShown && form.IsHandleCreated)
                        form.BeginInvoke((Action)form.Close);
                }
            }
            Assert.False(thread.IsAlive, "Main did not return");
            Assert.Null(error);
            return mainWindowShown;
        }

        [Fact]
        public void FirstStartSavesTheDefaultSettingsAndOpensTheMainWindow()
        {
            // The empty working directory must hold no settings yet, so the program takes its
            // first-start path.
            Assert.False(File.Exists(SettingsFile));

            Assert.True(RunProgram());

            var saved = JObject.Parse(File.ReadAllText(SettingsFile));
            // The written file must carry the same defaults that GetNewSettings produces.
            Assert.Equal(EditSettingsViewModel.GetNewSettings().ApiBaseUrl, (string)saved["ApiBaseUrl"]);
            Assert.Equal(EditSettingsViewModel.GetNewSettings().DownloadsFolder, (string)saved["DownloadsFolder"]);
        }

        [Fact]
        public void StartReadsTheSettingsAndRewritesTheOldApiBaseUrlOnce()
        {
            // Writes the old address through the same serializer the program reads with.
            SettingsSerializer.SaveSettingsToDefaultPath(new Settings { ApiBaseUrl = LegacyApiBaseUrl, DownloadsFolder = directory });

            Assert.True(RunProgram());

            Assert.Equal(directory, Globals.Settings.DownloadsFolder);
            // Reading the file again proves the program saved the rewritten address, not just held
            // it in memory.
            Assert.Equal("https://support-portal.example/support/", SettingsSerializer.GetSettingsFromDefaultPath().ApiBaseUrl);

            // Another address, even the old one spelt otherwise, stays as it is.
            SettingsSerializer.SaveSettingsToDefaultPath(new Settings { ApiBaseUrl = LegacyApiBaseUrl.ToUpperInvariant(), DownloadsFolder = directory });
            Assert.True(RunProgram());
            Assert.Equal(LegacyApiBaseUrl.ToUpperInvariant(), SettingsSerializer.GetSettingsFromDefaultPath().ApiBaseUrl);
        }

        [Fact]
        public void MainWindowMenuSwitchesPagesAndShowsProductsOnlyForCustomerIdsBelow1000()
        {
            Globals.Settings = EditSettingsViewModel.GetNewSettings();
            // Boundary cases: 0 and 1000 hide the products entry, and 1 and 999 show it.
            foreach (var (customerId, productsShown) in new[] { (0, false), (1, true), (999, true), (1000, false) })
            {
                Globals.CustomerSettings = new CustomerInformation { CustomerId = customerId };
                using (var window = new MainWindow())
                    Assert.Equal(productsShown, Field<AccordionControlElement>(window, "accNavProducts").Visible);
            }

            // A new window opens on the start page. Each menu click must then select its page and
            // place exactly one editor control on it.
            using (var window = new MainWindow())
            {
                var frame = Field<NavigationFrame>(window, "navFrameContent");
                Assert.Same(Field<NavigationPage>(window, "navPageStart"), frame.SelectedPage);

                Field<AccordionControlElement>(window, "accNavSettings").PerformClick();
                var settingsPage = Field<NavigationPage>(window, "navPageSettings");
                Assert.Same(settingsPage, frame.SelectedPage);
                Assert.IsType<EditSettingsControl>(Assert.Single(settingsPage.Controls.Cast<Control>()));

                Field<AccordionControlElement>(window, "accNavUserInformation").PerformClick();
                Assert.Same(Field<NavigationPage>(window, "navPageUserInformation"), frame.SelectedPage);
                Assert.IsType<CustomerInformationControl>(Assert.Single(Field<NavigationPage>(window, "navPageUserInformation").Controls.Cast<Control>()));
            }
        }

        [Fact]
        public void UserDataPageChecksTheRequiredFieldsAndSaves()
        {
            var vm = new CustomerInformationViewModel(new global::Produktassistent.Services.ServiceFactory());
            using (var form = new Form())
            {
                var page = new CustomerInformationControl { Dock = DockStyle.Fill };
                form.Controls.Add(page);
                page.SetBindings(vm);
                form.Show();

                // Setting Text on the editors is expected to update the bound view model, which
                // the mark and button checks below depend on.
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtCustomerId").Text = "42";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtUserFirstName").Text = "Erika";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtUserLastName").Text = "Muster";
                // Six digits are typed, but the test expects only the first five to be saved.
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtPostCode").Text = "123456";

                // The e-mail is still missing: its mark shows and saving is not possible.
                Assert.True(Field<Control>(page, "picNeedsEmail").Visible);
                Assert.False(Field<Control>(page, "picNeedsCustomerId").Visible);
                // Save stays disabled while any required field is still empty.
                Assert.False(Field<Control>(page, "cmdSave").Enabled);

                Field<DevExpress.XtraEditors.TextEdit>(page, "txtUserEmail").Text = "erika@example.org";
                Assert.False(Field<Control>(page, "picNeedsEmail").Visible);
                Assert.True(Field<Control>(page, "cmdSave").Enabled);

                // The save runs on the thread pool and is waited for there, so its continuations
                // do not need this thread while it is blocked in Wait.
                Task.Run(() => vm.SaveChangesAsync()).Wait();
                form.Close();
            }

            var saved = CustomerInformationSerializer.GetSettingsFromDefaultPath();
            Assert.Equal(42, saved.CustomerId);
            Assert.Equal("erika@example.org", saved.UserEmail);
            Assert.Equal("12345", saved.AddressPostCode);
            Assert.Equal("erika@example.org", Globals.CustomerSettings.UserEmail);
            // After saving there are no pending changes, so CanSave turns false.
            Assert.False(vm.CanSave);
        }

        [Fact]
        public void SettingsPageEditsAndSavesWithTheAdminPasswordEncrypted()
        {
            Globals.Settings = EditSettingsViewModel.GetNewSettings();
            var vm = new EditSettingsViewModel(Globals.Settings, new global::Produktassistent.Services.ServiceFactory());
            using (var form = new Form())
            {
                var page = new EditSettingsControl { Dock = DockStyle.Fill };
                form.Controls.Add(page);
                page.SetBindings(vm);
                form.Show();
                // Fresh default settings count as unchanged, so Save starts out disabled.
                Assert.False(Field<Control>(page, "cmdSave").Enabled);

                Field<DevExpress.XtraEditors.TextEdit>(page, "txtApiBaseUrl").Text = "http://127.0.0.1:5080/support/";
                Field<DevExpress.XtraEditors.ButtonEdit>(page, "txtDownloadsFolder").Text = directory;
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtAdminUser").Text = "admin";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtAdminPassword").Text = "geheim";
                Field<CheckBox>(page, "chkRunSetupsAsAdmin").Checked = true;
                Assert.True(Field<Control>(page, "cmdSave").Enabled);

                // Clicking the button goes through the page's own handler rather than calling the
                // view model directly.
                Field<Button>(page, "cmdSave").PerformClick();
                Assert.False(Field<Control>(page, "cmdSave").Enabled);
                form.Close();
            }

            var saved = SettingsSerializer.GetSettingsFromDefaultPath();
            Assert.Equal("http://127.0.0.1:5080/support/", saved.ApiBaseUrl);
            Assert.Equal(directory, saved.DownloadsFolder);
            Assert.Equal("admin", saved.Admin.Username);
            Assert.True(saved.Admin.RunSetupsAsUser);
            // The stored password must differ from the typed text yet decrypt back to it.
            Assert.NotEqual("geheim", saved.Admin.Password);
            Assert.Equal("geheim", StringMethods.Encryption.Decrypt(saved.Admin.Password));
            // Globals.Settings must hold the same encrypted value that was written to the file.
            Assert.Equal(saved.Admin.Password, Globals.Settings.Admin.Password);
        }
    }
}
