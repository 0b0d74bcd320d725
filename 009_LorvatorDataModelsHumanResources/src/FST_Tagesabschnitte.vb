' Plain Entity Framework entity holding scalar columns plus three Overridable navigation
' properties, each pointing to a single related row and paired with a Guid key column of the same
' name as that row's key.
Imports Lorvator
Imports Lorvator.Conversions
Imports HumanResourcesEnums
Imports System.Data.Entity

Public Class FST_Tagesabschnitte

    Public Property TagesabschnittUID As Guid
    Public Property TagesabschnittId As Integer
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property TagesabschnittsgruppeUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Von As TimeSpan
    ''' <summary>
    ''' Unlike Von, Bis may be Nothing, so a row can have a start time without an end time.
    ''' </summary>
    Public Property Bis As Nullable(Of TimeSpan)
    Public Property Benutzt As Boolean
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Tagesabschnittsgruppen As FST_Tagesabschnittsgruppen

End Class
