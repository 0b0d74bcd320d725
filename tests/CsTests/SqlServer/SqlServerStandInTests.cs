using System.Data.SqlClient;
using Xunit;

namespace CsTests.SqlServer
{
    public class SqlServerStandInTests
    {
        [Fact]
        public void BadStatementRaisesSqlException()
        {
            using (var connection = new SqlConnection(ServiceSettings.SqlServer().ConnectionString))
            {
                connection.Open();
                var error = Assert.Throws<SqlException>(() => new SqlCommand("SELECT * FROM [NoSuchTable]", connection).ExecuteNonQuery());
                Assert.Equal(208, error.Number);
            }
        }

        /// <summary>The statements and connection settings of 002's ServiceBrokerCommands, on a database of its own.</summary>
        [Fact]
        public void EnableBrokerSetsTheFlagOfSysDatabases()
        {
            const string database = "standin_broker_test";
            var settings = ServiceSettings.SqlServer();
            settings.MultipleActiveResultSets = true;
            settings.ConnectTimeout = 60;
            using (var connection = new SqlConnection(settings.ConnectionString))
            {
                connection.Open();
                new SqlCommand($"DROP DATABASE IF EXISTS [{database}]", connection).ExecuteNonQuery();
                new SqlCommand($"CREATE DATABASE [{database}]", connection).ExecuteNonQuery();
                var state = new SqlCommand("SELECT is_broker_enabled FROM sys.databases WHERE name = @name;", connection);
                state.Parameters.AddWithValue("@name", database);
                bool BrokerEnabled()
                {
                    using (var reader = state.ExecuteReader())
                    {
                        reader.Read();
                        return reader.GetBoolean(reader.GetOrdinal("is_broker_enabled"));
                    }
                }

                Assert.False(BrokerEnabled());
                new SqlCommand($"ALTER DATABASE [{database}] SET ENABLE_BROKER WITH ROLLBACK IMMEDIATE", connection).ExecuteNonQuery();
                Assert.True(BrokerEnabled());
                new SqlCommand($"DROP DATABASE [{database}]", connection).ExecuteNonQuery();
            }
        }
    }
}
