/*
 * Keeps the connection values that every database command on the page reads, and raises change
 * notifications for them and for the computed properties that depend on them. Values come from
 * typing or from an environment file, either picked by the user or named in EnvironmentFilePath.
 * The async methods run the blocking commands on the thread pool while BusyOperations is raised.
 * Failures go to the services' exception handler, except in the connection test, where each
 * failure becomes the message of its result row. Enabling the service broker always ends by
 * reading its state again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using ViewModels;
using ViewModels.IO.Commands;
using ViewModels.ProductAssistant;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Controls
{
  /// <summary>
  /// View model of the database tools page: the connection data (typed in or read from an
  /// environment file), the connection test and the service broker state of that database.
  /// </summary>
  public class DatabaseToolsViewModel : ViewModelBase
  {
    #region fields

    private IProductAssistantCommands commands;
    private IProductAssistantServices services;

    private string server;
    private string databaseName;
    private string user;
    private string password;
    private bool useIntegratedSecurity;
    private string environmentFilePath;
    /// <summary>
    /// Starts as an empty list, so a binding sees no rows rather than null before the first test.
    /// </summary>
    private IList<ConnectionTestResult> testResults = new List<ConnectionTestResult>();
    private bool isServiceBrokerEnabled;
    /// <summary>
    /// Kept apart from isServiceBrokerEnabled, so that "not read yet" or "read failed" differs from
    /// "read and disabled".
    /// </summary>
    private bool serviceBrokerStateLoaded;

    #endregion

    #region constructors and destructors

    public DatabaseToolsViewModel(IProductAssistantCommands commands, IProductAssistantServices services)
    {
      // Both are checked here because the methods call into them without null checks; only the
      // objects they hand back are guarded with "?.".
      this.commands = commands ?? throw new ArgumentNullException(nameof(commands));
      this.services = services ?? throw new ArgumentNullException(nameof(services));
    }

    #endregion

    #region properties

    public string Server
    {
      get => server;
      // The caller's name fills in "Server" as the changed property.
      set => SetConnectionValue(ref server, value);
    }

    public string DatabaseName
    {
      get => databaseName;
      set => SetConnectionValue(ref databaseName, value);
    }

    public string User
    {
      get => user;
      set => SetConnectionValue(ref user, value);
    }

    public string Password
    {
      get => password;
      set => SetConnectionValue(ref password, value);
    }

    /// <summary>Comes from an environment file only; the page has no field for it.</summary>
    public bool UseIntegratedSecurity
    {
      get => useIntegratedSecurity;
      set
      {
        if (useIntegratedSecurity == value)
        {
          return;
        }

        useIntegratedSecurity = value;
        OnPropertyChanged(nameof(UseIntegratedSecurity));
      }
    }

    public string EnvironmentFilePath
    {
      get => environmentFilePath;
      set
      {
        if (environmentFilePath == value)
        {
          return;
        }

        environmentFilePath = value;
        OnPropertyChanged(nameof(EnvironmentFilePath));
        // The computed property depends on this path, so it is notified with it.
        OnPropertyChanged(nameof(CanLoadConnectionInfoFromEnvironmentFilePath));
      }
    }

    public bool CanLoadConnectionInfoFromEnvironmentFilePath => !string.IsNullOrWhiteSpace(environmentFilePath);

    /// <summary>
    /// User and password are not required, since integrated security needs neither.
    /// </summary>
    public bool CanCheckDatabaseConnection => !string.IsNullOrWhiteSpace(server) && !string.IsNullOrWhiteSpace(databaseName);

    public IList<ConnectionTestResult> TestResults
    {
      get => testResults;
      private set
      {
        // No equality check: every finished test notifies, even with identical rows.
        testResults = value;
        OnPropertyChanged(nameof(TestResults));
      }
    }

    public bool IsServiceBrokerEnabled
    {
      get => isServiceBrokerEnabled;
      private set
      {
        if (isServiceBrokerEnabled == value)
        {
          return;
        }

        isServiceBrokerEnabled = value;
        OnPropertyChanged(nameof(IsServiceBrokerEnabled));
        // The derived property reads both broker fields, so both setters notify it.
        OnPropertyChanged(nameof(IsServiceBrokerDisabledOrNotLoaded));
      }
    }

    public bool ServiceBrokerStateLoaded
    {
      get => serviceBrokerStateLoaded;
      private set
      {
        if (serviceBrokerStateLoaded == value)
        {
          return;
        }

        serviceBrokerStateLoaded = value;
        OnPropertyChanged(nameof(ServiceBrokerStateLoaded));
        OnPropertyChanged(nameof(IsServiceBrokerDisabledOrNotLoaded));
      }
    }

    /// <summary>
    /// True before the first read, after a failed read, or when read and disabled; false only when
    /// read and enabled.
    /// </summary>
    public bool IsServiceBrokerDisabledOrNotLoaded => !serviceBrokerStateLoaded || !isServiceBrokerEnabled;

    #endregion

    #region methods

    /// <summary>Lets the user pick an environment file and takes its connection data.</summary>
    public void LoadConnectionInfoFromEnvironmentFile()
    {
      try
      {
        // A missing command, or a null answer such as a cancelled file choice, changes nothing;
        // Item1 is the file path and Item2 its connection data.
        var fileAndInfo = commands.GetConnectionFromEnvironmentCommand()?.GetConnectionInfo();
        if (fileAndInfo == null)
        {
          return;
        }

        EnvironmentFilePath = fileAndInfo.Item1;
        // SetConnectionInfo ignores null, so the path can change while the values stay.
        SetConnectionInfo(fileAndInfo.Item2);
      }
      catch (Exception exception)
      {
        services.GetExceptionHandler()?.HandleException(
          services.GetLocalizationService()?.ErrorLoadingEnvironment, exception, nameof(LoadConnectionInfoFromEnvironmentFile));
      }
    }

    /// <summary>Takes the connection data of the environment file named in EnvironmentFilePath.</summary>
    public void LoadConnectionFromEnvironmentFilePath()
    {
      if (!CanLoadConnectionInfoFromEnvironmentFilePath)
      {
        return;
      }

      try
      {
        // Reads the path already stored; a null result leaves the values as they are.
        SetConnectionInfo(commands.GetConnectionFromEnvironmentCommand()?.GetConnectionInfo(environmentFilePath));
      }
      catch (Exception exception)
      {
        services.GetExceptionHandler()?.HandleException(
          services.GetLocalizationService()?.ErrorLoadingEnvironment, exception, nameof(LoadConnectionFromEnvironmentFilePath));
      }
    }

    /// <summary>
    /// Resolves the server's host name, then logs in to the database; each step gives one row of
    /// TestResults with the error's message when it fails.
    /// </summary>
    public async Task CheckDatabaseConnectionAsync()
    {
      if (!CanCheckDatabaseConnection)
      {
        return;
      }

      try
      {
        BusyOperations += 1;
        // Both checks catch their own errors, so a finished run always gives exactly two rows,
        // host first.
        TestResults = await Task.Run(() => new[] { CheckHostName(), CheckDatabaseAccess() });
      }
      finally
      {
        // The counter drops even when the run throws.
        BusyOperations -= 1;
      }
    }

    public async Task LoadServiceBrokerStateAsync()
    {
      try
      {
        BusyOperations += 1;
        // The connection fields are read when the lambda runs on the worker thread, not when the
        // method is called.
        IsServiceBrokerEnabled = await Task.Run(() => commands.GetServiceBrokerEnabledCommand()
          .GetServiceBrokerEnabledState(server, databaseName, user, password, useIntegratedSecurity));
        // Set only after the read succeeded; the catch resets it, so a failure shows as "not
        // loaded" rather than disabled.
        ServiceBrokerStateLoaded = true;
      }
      catch (Exception exception)
      {
        ServiceBrokerStateLoaded = false;
        services.GetExceptionHandler()?.HandleException(
          services.GetLocalizationService()?.ErrorReadingServiceBrokerState, exception, nameof(LoadServiceBrokerStateAsync));
      }
      finally
      {
        BusyOperations -= 1;
      }
    }

    /// <summary>Enables the service broker, then reads its state again.</summary>
    public async Task EnableServiceBrokerAsync()
    {
      try
      {
        BusyOperations += 1;
        await Task.Run(() => commands.GetEnableServiceBrokerCommand()
          .SetServiceBrokerEnabled(server, databaseName, user, password, useIntegratedSecurity));
      }
      catch (Exception exception)
      {
        // This message is fixed German text rather than a localized one.
        services.GetExceptionHandler()?.HandleException(
          "Der Service Broker konnte nicht aktiviert werden!", exception, nameof(EnableServiceBrokerAsync));
      }
      finally
      {
        BusyOperations -= 1;
      }

      // Runs after the finally even when enabling failed, so the page shows the database's actual
      // state either way.
      await LoadServiceBrokerStateAsync();
    }

    /// <summary>
    /// "dbhost\SQL01,1433" splits at the backslash and the comma into "dbhost", "SQL01" and "1433",
    /// and only "dbhost" is resolved; a plain "dbhost" stays as it is.
    /// </summary>
    private ConnectionTestResult CheckHostName()
    {
      // "host\instance,port" names the host before the instance and the port.
      var host = server.Split('\\', ',')[0].Trim();
      var result = new ConnectionTestResult { TestName = services.GetLocalizationService()?.PhysicalConnection, TestInfo = host };
      try
      {
        // Every address found is listed, joined by ", "; success means only that resolution did
        // not throw.
        result.TestResultMessage = string.Join(", ", Dns.GetHostAddresses(host).Select(address => address.ToString()));
        result.WasSuccessfull = true;
      }
      catch (Exception exception)
      {
        // WasSuccessfull is not set here; the message joins the localized prefix with the
        // exception's text.
        result.TestResultMessage = $"{services.GetLocalizationService()?.ServerNotFound}: {exception.Message}";
      }

      return result;
    }

    private ConnectionTestResult CheckDatabaseAccess()
    {
      var result = new ConnectionTestResult { TestName = services.GetLocalizationService()?.DbAccess, TestInfo = databaseName };
      try
      {
        // The command reports failure only by throwing; its argument order puts integrated
        // security before the user, unlike the service broker commands.
        commands.GetCheckDatabaseConnectionCommand().CheckConnection(server, databaseName, useIntegratedSecurity, user, password);
        result.TestResultMessage = "Anmeldung erfolgreich";
        result.WasSuccessfull = true;
      }
      catch (Exception exception)
      {
        result.TestResultMessage = exception.Message;
      }

      return result;
    }

    private void SetConnectionInfo(ConnectionInfo info)
    {
      // A null from the environment command leaves every value unchanged.
      if (info == null)
      {
        return;
      }

      // Each value goes through its property setter, so its notifications are raised.
      Server = info.Server;
      DatabaseName = info.Database;
      User = info.User;
      Password = info.Password;
      UseIntegratedSecurity = info.UseIntegratedSecurity;
    }

    /// <summary>Sets one of the connection values; the connection test depends on all of them.</summary>
    private void SetConnectionValue(ref string field, string value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
    {
      // Equal values skip both notifications.
      if (field == value)
      {
        return;
      }

      field = value;
      OnPropertyChanged(propertyName);
      // Raised for each of the four values, though only server and database decide the result.
      OnPropertyChanged(nameof(CanCheckDatabaseConnection));
    }

    #endregion
  }
}
