' Declares an asynchronous contract for reading three independent groups of sync agent settings:
' SQL Server connection data, client auto-sync schedule and folder paths, and publisher,
' distributor and web synchronization data. Each getter returns a task of one nested data class,
' and nothing in the contract requires the three calls to be made in a given order or together.
Namespace CustomerManagement
Public Interface ISyncAgentSettingsCommand
    Function GetClientInfoAsync() As System.Threading.Tasks.Task(Of ClientInfo)
    Function GetServerInfoAsync() As System.Threading.Tasks.Task(Of ServerInfo)
    Function GetSyncMasterInfoAsync() As System.Threading.Tasks.Task(Of SyncMasterInfo)

    ''' <summary>
    ''' The nested classes hold only auto-properties, so an unset member reads as Nothing, 0 or
    ''' DateTime.MinValue.
    ''' </summary>
    Class ServerInfo
        Public Property SqlServerDatabaseName As String
        Public Property SqlServerName As String
        Public Property SqlServerPassword As String
        Public Property SqlServerUserName As String
    End Class

    Class ClientInfo
        Public Property SyncClientAutoSyncInterval As Integer
        Public Property SyncClientAutoSyncMinutes As String
        Public Property SyncClientLogsFolder As String
        Public Property SyncClientPublication As String
        Public Property SyncClientSnapshotFolder As String
        Public Property SyncClientTimeSpanEnd As DateTime
        Public Property SyncClientTimeSpanStart As DateTime
    End Class

    Class SyncMasterInfo
        Public Property DistributorName As String
        Public Property DistributorPassword As String
        Public Property DistributorUser As String
        Public Property PublisherName As String
        Public Property Publication As String
        Public Property PublicationDb As String
        Public Property PublisherUser As String
        Public Property PublisherPassword As String
        Public Property WebLogin As String
        Public Property WebPassword As String
        Public Property WebSynchronizationURL As String
    End Class
End Interface
End Namespace
