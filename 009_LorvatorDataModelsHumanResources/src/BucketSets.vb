''' <summary>
''' Groups Buckets through BucketSetBuckets join rows, which both classes hold as collections that
''' start empty. BetriebUID and AbteilungUID are stored beside the FST_Betriebe and FST_Abteilungen
''' references, and IstAktuell is an Integer, not a Boolean.
''' </summary>
Public Class BucketSets

#Region "Properties"

    Public Property SetUID As Guid

#End Region

#Region "Informationen"

    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid

    Public Property Bezeichnung As String
    Public Property Kürzel As String

    Public Property SortId As Integer

    Public Property IstAktuell As Integer

#End Region

#Region "Abhängigkeiten"

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Betriebe As FST_Betriebe

#End Region

#Region "Künstliche Objekte"

    Public Overridable Property BucketSetBuckets As ICollection(Of BucketSetBuckets) = New HashSet(Of BucketSetBuckets)

#End Region

End Class
