using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using CsTests.SqlServer;
using Produktassistent.Commands;
using Produktassistent.Controls;
using Produktassistent.Services;
using Xunit;

namespace CsTests.Produktassistent.Pages
{
  /// <summary>
  /// The database tools page against the SQL Server stand-in (stubs/SqlServer/start.sh).
  /// </summary>
  public class DatabaseToolsPageTests
  {
    /// <summary>
    /// Connection data come from ServiceSettings. A given database name replaces the default one
    /// from MARIADB_DATABASE.
    /// </summary>
    private static DatabaseToolsViewModel NewViewModel(string database = null) =>
      new DatabaseToolsViewModel(new ProductAssistantCommandFactory(), new ServiceFactory())
      {
        Server = ServiceSettings.SqlServer().DataSource,
        DatabaseName = database ?? ServiceSettings.Get("MARIADB_DATABASE"),
        User = ServiceSettings.Get("SQLSERVER_USER"),
        Password = ServiceSettings.Get("SQLSERVER_PASSWORD")
      };

    private static string EnvironmentFile(params string[] lines)
    {
      // A new temporary file holds the given lines, one per line.
      var file = Path.GetTempFileName();
      File.WriteAllLines(file, lines);
      return file;
    }

    private static void Execute(string sql)
    {
      // Runs on the server's own connection string, outside the view model, to create and remove
      // test databases.
      using (var connection = new SqlConnection(ServiceSettings.SqlServer().ConnectionString))
      {
        connection.Open();
        new SqlCommand(sql, connection).ExecuteNonQuery();
      }
    }

    [Fact]
    public async Task ConnectionCheckLogsInAndAWrongPasswordFailsWithTheServersMessage()
    {
      var vm = NewViewModel();
      await vm.CheckDatabaseConnectionAsync();
      // With the right login, the check yields two results and both are successful.
      Assert.Equal(new[] { true, true }, vm.TestResults.Select(result => result.WasSuccessfull));

      vm.Password = "wrong";
      // With a wrong password only the second result fails, and it carries the server's login
      // message naming the user.
      await vm.CheckDatabaseConnectionAsync();
      Assert.Equal(new[] { true, false }, vm.TestResults.Select(result => result.WasSuccessfull));
      Assert.Contains($"Login failed for user '{vm.User}'.", vm.TestResults[1].TestResultMessage);
    }

    [Fact]
    public void ConnectionDataComeFromTheEnvironmentFile()
    {
      // The file mixes a comment line, spaces around = and a password that holds =. The expected
      // values show that comments are skipped, names and values are trimmed, and each line splits
      // at its first =.
      var vm = new DatabaseToolsViewModel(new ProductAssistantCommandFactory(), new ServiceFactory())
      {
        EnvironmentFilePath = EnvironmentFile("# Testumgebung", "Server = 127.0.0.1,14330", "Database=humanresources", "User=enterprise", "Password=geheim=1")
      };
      vm.LoadConnectionFromEnvironmentFilePath();

      Assert.Equal(new[] { "127.0.0.1,14330", "humanresources", "enterprise", "geheim=1" }, new[] { vm.Server, vm.DatabaseName, vm.User, vm.Password });
      // After loading, the connection check is enabled.
      Assert.True(vm.CanCheckDatabaseConnection);
    }

    [Fact]
    public void EnvironmentFileWithoutItsDatabaseIsRefused()
    {
      var file = EnvironmentFile("Server=127.0.0.1,14330", "User=enterprise", "Password=geheim");
      var command = new ProductAssistantCommandFactory().GetConnectionFromEnvironmentCommand();

      // A file lacking the Database entry is refused with an InvalidDataException whose message
      // names the file and the entry.
      var error = Assert.Throws<InvalidDataException>(() => command.GetConnectionInfo(file));
      Assert.Equal($"In der Umgebungsdatei {file} fehlt der Eintrag Database.", error.Message);
    }

    [Fact]
    public async Task ServiceBrokerIsOffUntilThePageEnablesIt()
    {
      const string database = "broker_test_011";
      // Any database of that name is dropped first so that CREATE cannot fail on it. The finally
      // block drops it again even when an assert fails.
      Execute($"DROP DATABASE IF EXISTS [{database}]");
      Execute($"CREATE DATABASE [{database}]");
      try
      {
        var vm = NewViewModel(database);
        await vm.LoadServiceBrokerStateAsync();
        Assert.True(vm.ServiceBrokerStateLoaded);
        // A newly created database has the broker off, and its state counts as loaded.
        Assert.False(vm.IsServiceBrokerEnabled);

        await vm.EnableServiceBrokerAsync();
        Assert.True(vm.IsServiceBrokerEnabled);
        // After enabling, both the enabled flag and its inverse flag follow.
        Assert.False(vm.IsServiceBrokerDisabledOrNotLoaded);
      }
      finally
      {
        Execute($"DROP DATABASE [{database}]");
      }
    }
  }
}
