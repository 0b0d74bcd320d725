using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CongaSupportDataClients.WebApi;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using Licensing;
using Models.CustomerManagement;
using Produktassistent;
using Produktassistent.Commands;
using Produktassistent.Factories;
using Produktassistent.Licenses;
using Produktassistent.Services;
using Xunit;

namespace CsTests.Produktassistent.Pages
{
  /// <summary>
  /// The licence page: serial numbers from the portal stand-in (stubs/SupportPortal/start.sh), the
  /// drives of this machine, the serial numbers file and the licence update, which the licence
  /// server stand-in refuses.
  /// </summary>
  [Collection("Produktassistent")]
  public class LicensingPageTests
  {
    /// <summary>The page groups the serial numbers by the program that each number names before its first hyphen.</summary>
    [Fact]
    public void SerialnumbersOfTheCustomersTokenShowUnderTheirProgramsAndTheDrivesOfThisMachineLoad()
    {
      var client = new WebApiClient($"http://127.0.0.1:{Environment.GetEnvironmentVariable("SUPPORT_PORTAL_PORT") ?? "5080"}/support/");
      Globals.AccessToken = client.CustomerLogin.GetCustomerToken(4711, "it@muster-hotel.example");
      try
      {
        var vm = new LicensingViewModel(client, new ServiceFactory(), new ProductAssistantCommandFactory(), new DriveListProvider());
        using (var page = new LicensingControl())
        {
          page.SetBindings(vm);
          // The page's thread runs the load's continuations, as the program's message loop does.
          var load = vm.LoadDataAsync();
          while (!load.IsCompleted) Application.DoEvents();
          load.Wait();
          var grid = (GridView)((GridControl)page.Controls.Find("grdSerialnumbers", true)[0]).MainView;
          Assert.Equal(new[]
          {
            "Programm: Lohnmanager (21) (1)", "21-4711-8-124-7 | 12.4 | 8 - Netzwerk-Dongle",
            "Programm: Zeiten Manager (5503) (1)", "5503-4711-2-81-3 | 8.1 | 2 - Lokales Dongle"
          }, grid.GetShownRows());
        }
        Assert.True(vm.CanCreateSerialnumbersFile);
        var root = Assert.Single(vm.Drives, drive => drive.Name == "/");
        Assert.Equal(new DriveInfo("/").TotalSize.ToString(), root.Size);
        Assert.Matches(@"^\d{3}-\d+$", root.DongleId);
      }
      finally
      {
        Globals.AccessToken = null;
      }
    }

    [Fact]
    public void SerialnumbersFileListsEachNumberWithProgramVersionAndMethod()
    {
      var numbers = new[]
      {
        new Serialnumber { Number = "21-1234-5", Version = 123, Net = 8 },
        new Serialnumber { Number = "4000-77-1", Version = 45, Net = 2 }
      };

      var file = new ProductAssistantCommandFactory().GetCreateSerialnumberFileCommand()
        .CreateFile(numbers, new ServiceFactory().GetEnumNamesService());

      Assert.Equal(new[]
      {
        "Programm\tSeriennummer\tVersion\tMethode",
        "Lohnmanager (21)\t21-1234-5\t12.3\t8 - Netzwerk-Dongle",
        "Kassenbuch (4000)\t4000-77-1\t4.5\t2 - Lokales Dongle"
      }, File.ReadAllLines(file));
    }

    [Fact]
    public void LicenceUpdateIsRefusedAndLeavesTheLicenceFile()
    {
      var licence = Path.Combine(Lorvator.IO.SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator", "GLSysUse.liz");
      var before = File.Exists(licence) ? File.GetLastWriteTimeUtc(licence) : (DateTime?)null;
      string protocol = null;
      // Reads the update window's protocol while the error box shows, then closes the box.
      using (new System.Threading.Timer(_ =>
      {
        foreach (var form in Application.OpenForms.Cast<Form>().ToList())
        {
          if (form is LizenzRefreshWindow)
            protocol = (string)form.Invoke(new Func<string>(() => form.Controls.Find("txtProtokoll", true)[0].Text));
          else if (form.GetType().DeclaringType == typeof(MessageBox))
            form.BeginInvoke(new Action(form.Close));
        }
      }, null, 500, 500))
      using (var page = new LicensingControl())
      {
        ((SimpleButton)page.Controls.Find("cmdShowLicensing", true)[0]).PerformClick();
      }

      Assert.Contains("Ein Fehler ist während des Downloads aufgetreten", protocol);
      Assert.Equal(before, File.Exists(licence) ? File.GetLastWriteTimeUtc(licence) : (DateTime?)null);
    }
  }
}
