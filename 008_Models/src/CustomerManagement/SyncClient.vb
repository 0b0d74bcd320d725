' Holds one customer system's sync settings: method, publication, folders, ini path, service flag
' and automatic schedule.
Imports HumanResourcesEnums

Namespace CustomerManagement

    Public Class SyncClient

        Public Property SyncUID As Guid
        Public Property SystemUID As Guid
        ''' <summary>
        ''' AutoSyncInterval is a plain Integer that defaults to 0, while the window start and end
        ''' below are nullable TimeSpans that may stay unset.
        ''' </summary>
        Public Property AutoSyncInterval As Integer
        Public Property AutoSyncIntervalEnd As Nullable(Of TimeSpan)
        Public Property AutoSyncIntervalStart As Nullable(Of TimeSpan)
        Public Property AutoSyncMinutes As String
        Public Property IsService As Boolean
        Public Property LogsFolder As String
        Public Property Method As Syncmethoden
        Public Property Publication As String
        Public Property SnapshotsFolder As String
        Public Property SyncIniPath As String

    End Class

End Namespace
