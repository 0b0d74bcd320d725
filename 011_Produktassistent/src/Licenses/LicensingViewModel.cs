/*
 * Backs a licensing view by loading the customer's serial numbers from a data client, the
 * machine's logical drives, and the creation time of a local license file. It can also write the
 * serial numbers to a file. LoadDataAsync must run first, because it fills Serials, which decides
 * CanCreateSerialnumbersFile. Loading runs on pool threads, and BusyOperations counts the load
 * while it is in progress. Failures go to the services' exception handler together with a
 * localized message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using CongaSupportDataClients;
using Models.CustomerManagement;
using ViewModels;
using ViewModels.ProductAssistant;
using ViewModels.Services;
using ViewModels.Services.ProductAssistant;
using Drive = Produktassistent.Licenses.Drive;

namespace Produktassistent.Licenses
{
  public class LicensingViewModel : ViewModelBase
  {
    #region fields

    private IDataClient dataClient;
    private IProductAssistantServices services;
    private IProductAssistantCommands commands;
    private IDriveListProvider driveListProvider;

    private IList<Serialnumber> serials;
    private IList<Drive> drives = new List<Drive>();
    private DateTime? licenseFrom;

    #endregion

    #region constructors and destructors

    public LicensingViewModel(
      IDataClient dataClient,
      IProductAssistantServices services,
      IProductAssistantCommands commands,
      IDriveListProvider driveListProvider = null)
    {
      this.dataClient = dataClient ?? throw new ArgumentNullException(nameof(dataClient));
      this.services = services ?? throw new ArgumentNullException(nameof(services));
      this.commands = commands ?? throw new ArgumentNullException(nameof(commands));
      this.driveListProvider = driveListProvider ?? throw new ArgumentNullException(nameof(driveListProvider));
    }

    #endregion

    #region properties

    public IList<Serialnumber> Serials
    {
      get => serials;
      private set
      {
        // For List instances this compares references, so assigning a new list with the same
        // contents still raises notifications.
        if (Equals(serials, value))
        {
          return;
        }

        serials = value;

        // CanCreateSerialnumbersFile is derived from serials, so it is notified together with
        // Serials.
        OnPropertyChanged(nameof(CanCreateSerialnumbersFile));
        OnPropertyChanged(nameof(Serials));
      }
    }

    public DateTime? LicenseFrom
    {
      get => licenseFrom;
      private set
      {
        if (!IsDifferent(licenseFrom, value))
        {
          return;
        }

        licenseFrom = value;
        OnPropertyChanged(nameof(LicenseFrom));
      }
    }

    public IList<Drive> Drives
    {
      get => drives;
      set
      {
        if (Equals(drives, value))
        {
          return;
        }

        drives = value;
        OnPropertyChanged(nameof(Drives));
      }
    }

    public bool CanCreateSerialnumbersFile => serials != null && serials.Count > 0;

    #endregion

    #region methods

    public void CreateSerialnumbersFile()
    {
      if (!CanCreateSerialnumbersFile)
      {
        return;
      }

      try
      {
        // The file name is null when the factory returns no command, and a null or whitespace name
        // skips opening Explorer.
        var targetFilename = this.commands.GetCreateSerialnumberFileCommand()
          ?.CreateFile(serials, services.GetEnumNamesService());
        if (!string.IsNullOrWhiteSpace(targetFilename))
        {
          // Opens Explorer with the created file selected.
          System.Diagnostics.Process.Start("explorer.exe", @"/select, " + targetFilename);
        }
      }
      catch (Exception exception)
      {
        services.GetExceptionHandler()?.HandleException(
          services.GetLocalizationService()?.ErrorCreatingSerialnumbersFile,
          exception,
          nameof(CreateSerialnumbersFile));
      }
    }

    public async Task LoadDataAsync()
    {
      // Resetting to an empty list first keeps CanCreateSerialnumbersFile false while loading, and
      // it stays false if loading fails.
      Serials = new List<Serialnumber>();

      try
      {
        // Incremented before the awaits and decremented in finally, so the busy count stays
        // balanced even when an exception is handled.
        BusyOperations += 1;

        // Without an access token, GetSerialnumbers returns an empty array and never calls the
        // data client.
        Serials = await Task.Run(() => GetSerialnumbers(services.Options?.AccessToken));
        Drives = await Task.Run(() => this.driveListProvider?.GetDrives() ?? new List<Drive>());
      }
      catch (Exception exception)
      {
        services.GetExceptionHandler()?.HandleException(
          services.GetLocalizationService()?.ErrorLoadingData,
          exception,
          nameof(LoadDataAsync));
      }
      finally
      {
        BusyOperations -= 1;
      }

      // This runs after the busy count drops and outside the try block, so it is reached even when
      // loading serials or drives failed.
      LicenseFrom = await Task.Run(() => GetLicenseDate());
    }

    private IList<Serialnumber> GetSerialnumbers(string token)
    {
      if (string.IsNullOrWhiteSpace(token))
      {
        return new Serialnumber[0];
      }

      // Maps each client record to the view model's Serialnumber by copying six fields, and ToList
      // materializes the result on the worker thread.
      return dataClient.Serialnumbers.GetSerialnumbers(token)
        .Select(number => new Serialnumber
        {
          Check = number.Check,
          Id = number.Id,
          Net = number.Net,
          Number = number.Number,
          Type = number.Type,
          Version = number.Version
        })
        .ToList();
    }

    /// <summary>
    /// Returns null when the file is absent. Otherwise the file's local creation time is used as
    /// the license start date.
    /// </summary>
    private DateTime? GetLicenseDate()
    {
      var path = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
        "Lorvator\\GLSysUse.liz");
      if (!File.Exists(path))
      {
        return null;
      }

      FileInfo fileInfo = new FileInfo(path);
      return fileInfo.CreationTime;
    }

    #endregion
  }
}
