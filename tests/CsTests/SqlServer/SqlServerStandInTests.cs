/*
 * Checks that a statement naming an unknown table throws a SqlException with error number 208 on
 * the server described by ServiceSettings.
 */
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
    }
}
