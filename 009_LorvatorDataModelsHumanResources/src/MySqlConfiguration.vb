Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure.Interception
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

''' <summary>
''' Lets Entities run on MariaDB through the EF6 provider MySql.Data.Entity: EF finds this
''' configuration in the context's assembly and knows the provider "MySql.Data.MySqlClient",
''' which the connection string names (provider=MySql.Data.MySqlClient).
''' </summary>
Public Class MySqlConfiguration
    Inherits DbConfiguration

    Public Sub New()
        SetProviderFactory("MySql.Data.MySqlClient", MySqlClientFactory.Instance)
        SetProviderServices("MySql.Data.MySqlClient", New MySqlProviderServices())
        AddInterceptor(New LikeParameters())
    End Sub
End Class

''' <summary>
''' MySql.Data.Entity 6.9 writes String.Contains, StartsWith and EndsWith with a variable as a LIKE
''' on the parameter's name in quotes ('%p__linq__0%'), which matches nothing; this puts the
''' parameter itself into the pattern before a query runs.
''' </summary>
Public Class LikeParameters
    Inherits DbCommandInterceptor

    Public Overrides Sub ReaderExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of DbDataReader))
        command.CommandText = Regex.Replace(command.CommandText, "LIKE\s+'(%?)@?(p__linq__\d+)(%?)'", "LIKE CONCAT('$1', @$2, '$3')")
    End Sub
End Class

''' <summary>
''' MariaDB lists collations without an id (SHOW COLLATION gives NULL), which MySql.Data 6.9
''' cannot read when it opens a connection. Named in the connection string
''' (commandinterceptors=Lorvator.DataModels.HumanResources.MariaDbCollations,
''' LorvatorDataModelsHumanResources), it reads only the collations that have an id.
''' </summary>
Public Class MariaDbCollations
    Inherits BaseCommandInterceptor

    Public Overrides Function ExecuteReader(sql As String, behavior As CommandBehavior, ByRef returnValue As MySqlDataReader) As Boolean
        If sql <> "SHOW COLLATION" Then Return False
        returnValue = New MySqlCommand("SHOW COLLATION WHERE `Id` IS NOT NULL", ActiveConnection).ExecuteReader(behavior)
        Return True
    End Function
End Class
