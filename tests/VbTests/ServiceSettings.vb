Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' The connection data of the services on this machine from services/services.env; an
''' environment variable of the same name wins.
''' </summary>
Public Module ServiceSettings
    Public Function [Get](key As String) As String
        Dim dir = New FileInfo(GetType(ServiceSettings).Assembly.Location).Directory
        While Not File.Exists(Path.Combine(dir.FullName, "services", "services.env"))
            dir = dir.Parent
        End While
        Dim line = File.ReadAllLines(Path.Combine(dir.FullName, "services", "services.env")).
            First(Function(x) x.StartsWith(key & "="))
        Return If(Environment.GetEnvironmentVariable(key), line.Substring(key.Length + 1))
    End Function

    ''' <summary>The SQL Server stand-in with the suite's database.</summary>
    Public Function SqlServerConnectionString() As String
        Return New SqlConnectionStringBuilder With {
            .DataSource = SqlServerAddress(),
            .InitialCatalog = [Get]("MARIADB_DATABASE"),
            .UserID = [Get]("SQLSERVER_USER"),
            .Password = [Get]("SQLSERVER_PASSWORD"),
            .MultipleActiveResultSets = True
        }.ConnectionString
    End Function

    Public Function SqlServerAddress() As String
        Return $"127.0.0.1,{[Get]("SQLSERVER_PORT")}"
    End Function
End Module
