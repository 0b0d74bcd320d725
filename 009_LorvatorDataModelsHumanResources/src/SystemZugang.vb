''' <summary>
''' Stores one access entry of a system: Bezeichnung, Adresse, Passwort, ViaInfo and ServerInfo
''' texts, a Gruppe text, a SortId number and an IstService flag.
''' </summary>
Public Class SystemZugang

    Public Property ZugangUID As Guid
    Public Property SystemUID As Guid
    Public Property Bezeichnung As String
    Public Property SortId As Integer
    Public Property IstService As Boolean
    Public Property Adresse As String
    Public Property Passwort As String
    Public Property ViaInfo As String
    Public Property ServerInfo As String
    Public Property Gruppe As String

    Public Overridable Property SystemInfos As SystemInfo


End Class
