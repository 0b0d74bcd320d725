' Describes one SQL Server database entry of a customer system, with its server, database, login,
' version and active flag.
Namespace CustomerManagement

    Public Class CustomerSqlServer

        Public Property SqlServerUID As Guid
        Public Property SystemUID As Guid
        Public Property Database As String
        Public Property IsActive As Boolean
        Public Property IsExpressVersion As Boolean
        Public Property Note As String
        Public Property Password As String
        Public Property Server As String
        Public Property User As String
        ''' <summary>
        ''' Both ends of the validity range are nullable here, so either one may be left unset.
        ''' </summary>
        Public Property ValidFrom As Nullable(Of DateTime)
        Public Property ValidTo As Nullable(Of DateTime)
        Public Property Version As String

    End Class

End Namespace
