''' <summary>
''' Stores one system's sync client setup: an AutoSync interval with a minutes text, an optional
''' start/end TimeSpan window, a service flag, the MomentaufnahmenOrdner, LogsOrdner and SyncIniPfad
''' paths, Veröffentlichung and an integer Methode.
''' </summary>
Public Class SystemSyncClient

    Public Property SyncClientUID As Guid
    Public Property SystemUID As Guid
    Public Property AutoSyncIntervall As Integer
    Public Property AutoSyncMinuten As String
    Public Property AutoSyncZeitraumStart As TimeSpan?
    Public Property AutoSyncZeitraumEnde As TimeSpan?
    Public Property IstService As Boolean
    Public Property MomentaufnahmenOrdner As String
    Public Property LogsOrdner As String
    Public Property SyncIniPfad As String
    Public Property Veröffentlichung As String
    Public Property Methode As Integer
    Public Overridable Property SystemInfos As SystemInfo

End Class
