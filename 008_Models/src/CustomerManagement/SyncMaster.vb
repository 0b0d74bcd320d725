' Plain data holder for one customer's sync configuration: database and publication connection
' details, snapshot settings, web access and a usage period, plus audit fields; it has no logic
' and does no validation.
Namespace CustomerManagement
    Public Class SyncMaster

#Region "Properties"

        Public Property SyncMasterUID As Guid
        Public Property CustomerUID As Guid
        Public Property DatabaseName As String
        Public Property DatabaseServer As String
        Public Property DatabaseServerVersion As String
        Public Property DatabaseUser As String
        Public Property DatabasePassword As String
        Public Property PublicationName As String
        Public Property PublicationServer As String
        Public Property PublicationUser As String
        Public Property PublicationPassword As String
        Public Property SnapshotFolder As String
        Public Property SnapshotIsCompressed As Boolean
        Public Property SnapshotVirtualFolder As String
        Public Property UsedFrom As DateTime
        ''' <summary>
        ''' Nullable, unlike UsedFrom, so the end of the usage period may be absent.
        ''' </summary>
        Public Property UsedUntil As DateTime?
        Public Property WebLogin As String
        Public Property WebPassword As String
        Public Property WebUrl As String

#Region "Change / Creation / Installation"

        ''' <summary>
        ''' The change fields are nullable and may hold Nothing, whereas the creation and
        ''' installation fields below are value types that always hold a value.
        ''' </summary>
        Public Property ChangedAt As DateTime?
        Public Property ChangedByUID As Guid?
        Public Property ChangedByShortname As String

        Public Property CreatedAt As DateTime
        Public Property CreatorUID As Guid
        Public Property CreatorShortname As String

        Public Property InstalledAt As DateTime
        Public Property InstallerUID As Guid
        Public Property InstallerShortname As String

#End Region

#End Region

    End Class
End Namespace
