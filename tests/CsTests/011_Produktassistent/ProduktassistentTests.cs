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
        private const string LegacyApiBaseUrl = "https://api.legacy-support.example/support/";
        private readonly string previousDirectory = Environment.CurrentDirectory;
        private readonly SynchronizationContext previousContext = SynchronizationContext.Current;
        private readonly string directory = Path.Combine(Path.GetTempPath(), "produktassistent-" + Guid.NewGuid().ToString("N"));

        public ProduktassistentTests()
        {
            Directory.CreateDirectory(directory);
            Environment.CurrentDirectory = directory;
            Globals.Settings = null;
            Globals.CustomerSettings = null;
            Globals.AccessToken = null;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = previousDirectory;
            SynchronizationContext.SetSynchronizationContext(previousContext);
            Directory.Delete(directory, true);
        }

        private static string SettingsFile => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Conga", "Produktassistent", "Einstellungen.json");

        private static T Field<T>(object owner, string name) =>
            (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);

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

                Field<DevExpress.XtraEditors.TextEdit>(page, "txtCustomerId").Text = "42";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtUserFirstName").Text = "Erika";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtUserLastName").Text = "Muster";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtPostCode").Text = "123456";

                // The e-mail is still missing: its mark shows and saving is not possible.
                Assert.True(Field<Control>(page, "picNeedsEmail").Visible);
                Assert.False(Field<Control>(page, "picNeedsCustomerId").Visible);
                Assert.False(Field<Control>(page, "cmdSave").Enabled);

                Field<DevExpress.XtraEditors.TextEdit>(page, "txtUserEmail").Text = "erika@example.org";
                Assert.False(Field<Control>(page, "picNeedsEmail").Visible);
                Assert.True(Field<Control>(page, "cmdSave").Enabled);

                Task.Run(() => vm.SaveChangesAsync()).Wait();
                form.Close();
            }

            var saved = CustomerInformationSerializer.GetSettingsFromDefaultPath();
            Assert.Equal(42, saved.CustomerId);
            Assert.Equal("erika@example.org", saved.UserEmail);
            Assert.Equal("12345", saved.AddressPostCode);
            Assert.Equal("erika@example.org", Globals.CustomerSettings.UserEmail);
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
                Assert.False(Field<Control>(page, "cmdSave").Enabled);

                Field<DevExpress.XtraEditors.TextEdit>(page, "txtApiBaseUrl").Text = "http://127.0.0.1:5080/support/";
                Field<DevExpress.XtraEditors.ButtonEdit>(page, "txtDownloadsFolder").Text = directory;
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtAdminUser").Text = "admin";
                Field<DevExpress.XtraEditors.TextEdit>(page, "txtAdminPassword").Text = "geheim";
                Field<CheckBox>(page, "chkRunSetupsAsAdmin").Checked = true;
                Assert.True(Field<Control>(page, "cmdSave").Enabled);

                Field<Button>(page, "cmdSave").PerformClick();
                Assert.False(Field<Control>(page, "cmdSave").Enabled);
                form.Close();
            }

            var saved = SettingsSerializer.GetSettingsFromDefaultPath();
            Assert.Equal("http://127.0.0.1:5080/support/", saved.ApiBaseUrl);
            Assert.Equal(directory, saved.DownloadsFolder);
            Assert.Equal("admin", saved.Admin.Username);
            Assert.True(saved.Admin.RunSetupsAsUser);
            Assert.NotEqual("geheim", saved.Admin.Password);
            Assert.Equal("geheim", StringMethods.Encryption.Decrypt(saved.Admin.Password));
            Assert.Equal(saved.Admin.Password, Globals.Settings.Admin.Password);
        }
    }
}
