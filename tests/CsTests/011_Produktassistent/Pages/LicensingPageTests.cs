using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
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
  /// The licence page: the serial numbers file and the licence update, which the licence server
  /// stand-in refuses (its serial numbers from the portal stand-in: PortalPagesTests).
  /// </summary>
  [Collection("Produktassistent")]
  public class LicensingPageTests
  {
    [Fact]
    public void SerialnumbersFileListsEachNumberWithProgramVersionAndMethod()
    {
      // The program is taken from the part before the first hyphen. The expected lines show
      // Version 123 as 12.3 and 45 as 4.5, and Net as its number followed by its name.
      var numbers = new[]
      {
        new Serialnumber { Number = "21-1234-5", Version = 123, Net = 8 },
        new Serialnumber { Number = "4000-77-1", Version = 45, Net = 2 }
      };

      var file = new ProductAssistantCommandFactory().GetCreateSerialnumberFileCommand()
        .CreateFile(numbers, new ServiceFactory().GetEnumNamesService());

      // The file is tab-separated: a header line first, then one line per number in input order.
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
      // The licence file's write time, or null when the file is missing, is compared after the
      // update.
      var before = File.Exists(licence) ? File.GetLastWriteTimeUtc(licence) : (DateTime?)null;
      string protocol = null;
      // Reads the update window's protocol while the error box shows, then closes the box.
      using (new System.Threading.Timer(_ =>
      {
        // The open forms are copied to a list first, so the loop does not walk the live collection
        // from the timer's thread.
        foreach (var form in Application.OpenForms.Cast<Form>().ToList())
        {
          // The protocol text box belongs to the update window's thread, so it is read through
          // Invoke. Message boxes are closed through BeginInvoke without waiting.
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

      // The protocol keeps the download error that the update window wrote.
      Assert.Contains("Ein Fehler ist während des Downloads aufgetreten", protocol);
      // The licence file is neither written nor created.
      Assert.Equal(before, File.Exists(licence) ? File.GetLastWriteTimeUtc(licence) : (DateTime?)null);
    }
  }
}
