using System.Data.SqlClient;
using ViewModels.IO.Commands;

namespace DatabaseCommands.Common
{
  /// <summary>
  /// Logs in to a SQL Server database. A failed login throws the SqlException that names the
  /// cause; a successful one returns.
  /// </summary>
  public class CheckDatabaseConnectionCommand : ICheckDatabaseConnectionCommand
  {
    public void CheckConnection(string server, string database, bool useIntegratedSecurity, string user, string password)
    {
      var builder = new SqlConnectionStringBuilder
      {
        DataSource = server,
        InitialCatalog = database,
        IntegratedSecurity = useIntegratedSecurity,
        ConnectTimeout = 15
      };
      if (!useIntegratedSecurity)
      {
        builder.UserID = user ?? string.Empty;
        builder.Password = password ?? string.Empty;
      }

      using (var connection = new SqlConnection(builder.ConnectionString))
      {
        connection.Open();
      }
    }
  }
}
