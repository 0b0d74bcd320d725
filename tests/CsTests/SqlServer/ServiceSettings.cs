using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;

namespace CsTests.SqlServer
{
    /// <summary>
    /// The connection data of the services (services/services.env; an environment variable of the
    /// same name overrides a line) and the connection string of the SQL Server stand-in.
    /// </summary>
    internal static class ServiceSettings
    {
        public static string Get(string name)
        {
            var value = Environment.GetEnvironmentVariable(name);
            if (value != null) return value;
            var folder = new FileInfo(typeof(ServiceSettings).Assembly.Location).Directory;
            while (!File.Exists(Path.Combine(folder.FullName, "services", "services.env"))) folder = folder.Parent;
            return File.ReadAllLines(Path.Combine(folder.FullName, "services", "services.env"))
                .Select(line => line.Split(new[] { '=' }, 2))
                .First(pair => pair.Length == 2 && pair[0] == name)[1];
        }

        public static SqlConnectionStringBuilder SqlServer(string database = null) => new SqlConnectionStringBuilder
        {
            DataSource = "127.0.0.1," + Get("SQLSERVER_PORT"),
            InitialCatalog = database ?? Get("MARIADB_DATABASE"),
            UserID = Get("SQLSERVER_USER"),
            Password = Get("SQLSERVER_PASSWORD"),
        };
    }
}
