using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using DevExpress.Utils.VisualEffects;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Tile;
using Produktassistent;
using Produktassistent.Controls;
using Produktassistent.Commands;
using Produktassistent.Factories;
using Produktassistent.Licenses;
using Produktassistent.Products;
using Produktassistent.Services;
using Produktassistent.Settings;
using Produktassistent.Setups;
using Xunit;

namespace CsTests.Produktassistent.Portal
{
  /// <summary>
  /// The start page, the setups page, the products page and the licence page through their view
  /// models and the program's client (DataClientFactory) against the portal stand-in
  /// (stubs/SupportPortal/start.sh, port SUPPORT_PORTAL_PORT, 5080 if unset). Downloads go to a
  /// fresh folder: the configured one, or with no folder set the user's Downloads folder, which
  /// XDG_DOWNLOAD_DIR points at.
  /// </summary>
  [Collection("Produktassistent")]
  public class PortalPagesTests : IDisposable
  {
    private readonly string downloads = Path.Combine(Path.GetTempPath(), "portalpages-" + Guid.NewGuid().ToString("N"));
    private readonly string userDownloads = Environment.GetEnvironmentVariable("XDG_DOWNLOAD_DIR");

    public PortalPagesTests()
    {
      Globals.Settings = new Settings
      {
        ApiBaseUrl = $"http://127.0.0.1:{Environment.GetEnvironmentVariable("SUPPORT_PORTAL_PORT") ?? "5080"}/support/",
        DownloadsFolder = downloads
      };
      Globals.CustomerSettings = new CustomerInformation { CustomerId = 4711, UserEmail = "it@muster-hotel.example" };
      Globals.AccessToken = null;
    }

    public void Dispose()
    {
      Globals.Settings = null;
      Globals.CustomerSettings = null;
      Globals.AccessToken = null;
      Environment.SetEnvironmentVariable("XDG_DOWNLOAD_DIR", userDownloads);
      if (Directory.Exists(downloads)) Directory.Delete(downloads, true);
    }

    private static T Field<T>(object owner, string name) =>
      (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);

    private static Form uiHost;

    /// <summary>
    /// Runs a page's job on one UI thread with a message loop, as in the program, so the view
    /// model's continuations and the pages' overlays come back to the thread of the page. The
    /// thread stays for all these tests: Mono's WinForms takes no second loop on a new thread.
    /// </summary>
    private static void OnUiThread(Func<Task> job)
    {
      if (uiHost == null)
      {
        var ready = new ManualResetEventSlim();
        var thread = new Thread(() =>
        {
          uiHost = new Form { ShowInTaskbar = false, Opacity = 0 };
          uiHost.Shown += (s, e) => ready.Set();
          Application.Run(uiHost);
        }) { IsBackground = true };
        thread.SetApartmentState(ApartmentState.STA);
        thread.Start();
        ready.Wait();
      }
      Exception error = null;
      var done = new ManualResetEventSlim();
      ThreadExceptionEventHandler failed = (s, e) => { error = error ?? e.Exception; done.Set(); };
      Application.ThreadException += failed;
      uiHost.BeginInvoke(new Action(async () =>
      {
        try { await job(); }
        catch (Exception exception) { error = exception; }
        finally { done.Set(); }
      }));
      var ended = done.Wait(TimeSpan.FromSeconds(90));
      Application.ThreadException -= failed;
      Assert.True(ended, "The page's job did not end");
      if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
    }

    private static async Task Until(Func<bool> condition)
    {
      for (var waited = 0; !condition() && waited < 15000; waited += 100) await Task.Delay(100);
      Assert.True(condition());
    }

    /// <summary>Closes each message box the program's exception handler shows, counting them.</summary>
    private sealed class MessageBoxCloser : IDisposable
    {
      private readonly System.Threading.Timer timer;
      public int Closed;

      public MessageBoxCloser()
      {
        timer = new System.Threading.Timer(_ =>
        {
          foreach (var form in Application.OpenForms.Cast<Form>().Where(f => f.GetType().DeclaringType == typeof(MessageBox)).ToList())
          {
            form.BeginInvoke(new Action(form.Close));
            Closed++;
          }
        }, null, 300, 300);
      }

      public void Dispose() => timer.Dispose();
    }

    [Fact]
    public void StartpageLogsInAndShowsTheNewsWithTheirCountOnTheBadge() => OnUiThread(async () =>
    {
      using (var form = new Form { Width = 1200, Height = 800 })
      {
        var page = new Startpage { Dock = DockStyle.Fill };
        form.Controls.Add(page);
        var adorner = new AdornerUIManager();
        var vm = new StartpageViewModel(DataClientFactory.GetClient(), new ServiceFactory());
        page.SetBindings(vm);
        page.SetAdornerManager(adorner);
        form.Show();

        await vm.InitializeAsync();
        await vm.LoadDataAsync();

        Assert.Equal(StartpageViewModel.CustomerAccessStates.Valid, vm.AccessState);
        Assert.False(string.IsNullOrWhiteSpace(Globals.AccessToken));
        var badge = Assert.Single(adorner.Elements);
        Assert.True(badge.Visible);
        Assert.Equal("2", badge.Properties.Text);

        Field<DevExpress.XtraEditors.SimpleButton>(page, "cmdOpenFlyoutNews").PerformClick();
        Assert.True(Field<DevExpress.Utils.FlyoutPanel>(page, "flyoutPanelNews").Visible);
        Assert.Same(vm.News, Field<DevExpress.XtraGrid.GridControl>(page, "grdNews").DataSource);
        // Newest first.
        Assert.Equal(new[] { "Wartung des Support-Portals", "Lohn-Manager 12.4 erschienen" }, vm.News.Select(entry => entry.Title));
        form.Close();
      }
    });

    /// <summary>
    /// The portal refuses a wrong e-mail without an error, so the view model turns the missing
    /// token into Invalid; NotVerified follows only a call that throws (here: no portal at the
    /// address), after the error box.
    /// </summary>
    [Fact]
    public void WrongEmailIsInvalidAndAnUnreachablePortalLeavesTheAccessNotVerified() => OnUiThread(async () =>
    {
      Globals.CustomerSettings.UserEmail = "verwaltung@beispiel-klinik.example";
      var vm = new StartpageViewModel(DataClientFactory.GetClient(), new ServiceFactory());
      await vm.InitializeAsync();
      Assert.Equal(StartpageViewModel.CustomerAccessStates.Invalid, vm.AccessState);
      Assert.Null(Globals.AccessToken);

      Globals.Settings.ApiBaseUrl = "http://127.0.0.1:9/support/";
      vm = new StartpageViewModel(DataClientFactory.GetClient(), new ServiceFactory());
      using (var boxes = new MessageBoxCloser())
      {
        await vm.InitializeAsync();
        Assert.Equal(1, boxes.Closed);
      }
      Assert.Equal(StartpageViewModel.CustomerAccessStates.NotVerified, vm.AccessState);
    });

    /// <summary>No downloads folder is set, as after the first start: the setup goes into the user's Downloads folder, made when missing.</summary>
    [Fact]
    public void SetupsPageListsFiltersGroupsAndDownloadsASetupWithProgress() => OnUiThread(async () =>
    {
      Globals.Settings.DownloadsFolder = null;
      Environment.SetEnvironmentVariable("XDG_DOWNLOAD_DIR", downloads);
      var vm = new SetupsViewModel(DataClientFactory.GetClient(), new ServiceFactory());
      using (var form = new Form { Width = 1200, Height = 800 })
      {
        var page = new SetupsPage(vm) { Dock = DockStyle.Fill };
        form.Controls.Add(page);
        form.Show();
        await vm.LoadSetupsAsync();

        // Only the states selected by default are listed: the beta update is left out.
        Assert.Equal(new[] { "Lohn-Manager 12.4", "Zeiten-Manager 8.1" }, vm.Setups.Select(setup => setup.Name));
        var tiles = Field<TileView>(page, "tvSetups");
        Assert.Equal(new[] { "Typ: Produkt (2)" }, tiles.GroupHeaders);
        // A new grouping shows at once.
        Field<ComboBox>(page, "cmbGroupings").SelectedIndex = 1;
        Assert.Equal(new[] { "Status: Öffentlich (2)" }, tiles.GroupHeaders);
        vm.FilterStates.Single(filter => filter.Name == "Beta").IsSelected = true;
        Assert.Equal(3, vm.Setups.Count());
        Assert.Equal(new[] { "Beta", "Öffentlich" }, tiles.GroupHeaders.Select(header => header.Split(':', '(')[1].Trim()));

        // Details and the installed version, as the check file does not exist here.
        await Until(() => vm.Setups.All(setup => setup.InstallationState != InstallationStates.NoInformation || setup.CheckMethod == global::CongaSupportModels.Setups.CheckMethods.Undefined));
        vm.SelectedSetup = vm.Setups.First();
        Assert.Equal("Lohn-Manager 12.4", vm.SetupName);
        Assert.EndsWith("/support/files/setups/LohnManager-12.4-Setup.txt", vm.SetupSourceUri);
        Assert.Equal(InstallationStates.NotInstalled, vm.SelectedSetup.InstallationState);
        Assert.Null(vm.SelectedSetup.InstalledVersion);
        Assert.False(vm.CanRunSetup);

        var progress = 0;
        vm.SetupDownloadProgress += setup => progress = Math.Max(progress, setup.DownloadPercent);
        vm.DownloadSelectedSetup();
        Assert.True(vm.IsSetupDownloading);
        await Until(() => !vm.IsSetupDownloading);

        var file = Path.Combine(downloads, "LohnManager-12.4-Setup.txt");
        Assert.Equal(file, vm.SetupLocalFile);
        Assert.StartsWith("Setup file LohnManager-12.4-Setup", File.ReadAllText(file));
        Assert.Equal(100, progress);
        Assert.True(vm.CanRunSetup);
        // Mono starts no non-executable file (it refuses with "Access denied"), and RunSetup keeps
        // that to itself.
        vm.RunSetup();

        // A downloaded file of version 6.9.5.0 is older than the portal's 8.1.0.40.
        File.Copy(Path.Combine(Path.GetDirectoryName(typeof(PortalPagesTests).Assembly.Location), "MySql.Data.dll"), Path.Combine(downloads, "ZeitenManager-8.1-Setup.txt"));
        await vm.LoadSetupsAsync();
        var older = vm.Setups.Single(setup => setup.Name == "Zeiten-Manager 8.1");
        await Until(() => older.SetupVersion == "6.9.5.0");
        Assert.Equal(InstallationStates.OldVersion, older.SetupState);

        // A download that the portal refuses shows the error and leaves no file to run.
        vm.SelectedSetup = older;
        older.DownloadUrl += ".fehlt";
        using (var boxes = new MessageBoxCloser())
        {
          vm.DownloadSelectedSetup();
          await Until(() => !vm.IsSetupDownloading);
          Assert.Equal(1, boxes.Closed);
        }
        Assert.False(vm.CanRunSetup);
        form.Close();
      }
    });

    [Fact]
    public void ProductsPageFollowsTheStartDiagramToAProductsDocumentsAndDownloadsOne() => OnUiThread(async () =>
    {
      var vm = new ProductsViewModel(DataClientFactory.GetClient(), new ServiceFactory());
      using (var form = new Form { Width = 1200, Height = 800 })
      {
        var page = new ProductsControl { Dock = DockStyle.Fill };
        form.Controls.Add(page);
        page.SetBindings(vm);
        form.Show();
        await vm.LoadDataAsync();

        Assert.True(vm.CurrentDiagram.IsStartDiagram);
        var diagram = Field<DevExpress.XtraDiagram.DiagramControl>(page, "diagramProducts");
        var item = diagram.Items.First(shape => (shape.Tag as global::CongaSupportModels.Products.DiagramItem)?.NextDiagram != null);
        diagram.SelectItems(item);
        await Until(() => vm.CurrentDiagram.Name == "Lohn-Manager" && vm.ProductDocuments?.Count() == 2);
        Assert.Equal("Lohn-Manager", vm.ProductName);

        var document = vm.ProductDocuments.First();
        Assert.Equal("Handbuch Lohn-Manager", document.Name);
        Assert.Null(document.LocalPath);
        vm.SelectedDocument = document;
        // An older, longer copy of the file is overwritten whole.
        var file = Path.Combine(downloads, "Lohn-Manager-Handbuch.txt");
        Directory.CreateDirectory(downloads);
        File.WriteAllText(file, new string('-', 10000) + "alte Fassung");
        using (var boxes = new MessageBoxCloser())
          await vm.OpenSelectedDocumentAsync();

        Assert.Equal(file, document.LocalPath);
        Assert.Contains("Lohn-Manager", File.ReadAllText(file));
        Assert.DoesNotContain("alte Fassung", File.ReadAllText(file));
        Assert.True(vm.CanShowDocumentInExplorer);

        vm.NavigateBackToStartDiagramm();
        Assert.True(vm.CurrentDiagram.IsStartDiagram);
        form.Close();
      }
    });

    /// <summary>
    /// The licence page lists the serial numbers of the customer's token under the program that
    /// each number names before its first hyphen, and the drives of this machine.
    /// </summary>
    [Fact]
    public void LicencePageListsTheCustomersSerialnumbersUnderTheirProgramsAndTheDrivesOfThisMachine() => OnUiThread(async () =>
    {
      var client = DataClientFactory.GetClient();
      Globals.AccessToken = client.CustomerLogin.GetCustomerToken(4711, "it@muster-hotel.example");
      var vm = new LicensingViewModel(client, new ServiceFactory(), new ProductAssistantCommandFactory(), new DriveListProvider());
      using (var form = new Form { Width = 1200, Height = 800 })
      {
        var page = new LicensingControl { Dock = DockStyle.Fill };
        form.Controls.Add(page);
        page.SetBindings(vm);
        form.Show();
        await vm.LoadDataAsync();

        Assert.Equal(new[]
        {
          "Programm: Lohnmanager (21) (1)", "21-4711-8-124-7 | 12.4 | 8 - Netzwerk-Dongle",
          "Programm: Zeiten Manager (5503) (1)", "5503-4711-2-81-3 | 8.1 | 2 - Lokales Dongle"
        }, ((GridView)Field<DevExpress.XtraGrid.GridControl>(page, "grdSerialnumbers").MainView).GetShownRows());
        Assert.True(vm.CanCreateSerialnumbersFile);
        var root = Assert.Single(vm.Drives, drive => drive.Name == "/");
        Assert.Equal(new DriveInfo("/").TotalSize.ToString(), root.Size);
        Assert.Matches(@"^\d{3}-\d+$", root.DongleId);
        form.Close();
      }
    });
  }
}
