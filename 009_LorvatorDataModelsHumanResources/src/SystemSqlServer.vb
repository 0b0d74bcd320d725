''' <summary>
''' Records one SQL Server entry for a system: server and database names, username, password,
''' version, IstExpress and Aktiv flags, and a GültigVon/GültigBis range whose nullable ends may
''' stay unset.
''' </summary>
Public Class SystemSqlServer

    Public Property SqlServerUID As Guid
    Public Property SystemUID As Guid
    Public Property Servername As String
    Public Property Version As String
    Public Property Username As String
    Public Property Passwort As String
    Public Property Datenbankname As String
    Public Property IstExpress As Boolean
    Public Property GültigVon As Date?
    Public Property GültigBis As Date?
    Public Property Aktiv As Boolean
    Public Property Notiz As String
    Public Overridable Property SystemInfos As SystemInfo


End Class
