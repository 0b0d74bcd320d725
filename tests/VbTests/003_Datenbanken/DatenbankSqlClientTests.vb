Imports System.IO
Imports Datenbanken
Imports Xunit

Namespace Datenbanken
    Public Class DatenbankSqlClientTests
        <Fact>
        Public Sub BackupWritesADumpFileOfTheDatabase()
            ' A unique folder per run. It is removed recursively in Finally.
            Dim folder = Path.Combine(Path.GetTempPath(), $"backup-{Guid.NewGuid()}")
            Directory.CreateDirectory(folder)
            Try
                ' Writes the dump into the given folder under the given file name. The test checks
                ' only that the file exists and contains CREATE TABLE text.
                DatenbankSqlClient.BackupDatabase(ServiceSettings.SqlServerConnectionString(), ServiceSettings.Get("MARIADB_DATABASE"), folder, "suite.bak", "Suite")
                Dim dump = Path.Combine(folder, "suite.bak")
                Assert.True(File.Exists(dump))
                Assert.Contains("CREATE TABLE", File.ReadAllText(dump))
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub
    End Class
End Namespace
