' Entity for a terminal, with four Overridable child collections that the constructor fills with
' empty HashSets, and an optional link to one FST_Benutzer row. BetriebUID is a plain column here
' with no navigation property beside it.
Imports Lorvator
Imports Lorvator.Conversions
Imports HumanResourcesEnums
Imports System.Data.Entity

Public Class FST_Terminals

    Public Sub New()
        Me.ADR_Fehlzeiten = New HashSet(Of ADR_Fehlzeiten)
        Me.ADR_Zeiten = New HashSet(Of ADR_Zeiten)
        ' Two collections of the same ADR_Zeiten type mean two separate relationships from
        ' ADR_Zeiten to this class, each filling one collection.
        ADR_Zeiten1 = New HashSet(Of ADR_Zeiten)
        Me.NachrichtenLesevermerke = New HashSet(Of NachrichtenLesevermerke)
    End Sub

    Public Property TerminalUID As Guid
    Public Property TerminalNr As Integer
    Public Property TerminalName As String
    Public Property Storno As Boolean
    Public Property Kürzel As String
    Public Property SortId As Integer
    ''' <summary>
    ''' AktivAb and AktivBis are both nullable, so either end can stay open; the class does not
    ''' check their order.
    ''' </summary>
    Public Property AktivAb As Nullable(Of Date)
    Public Property Status As Integer
    Public Property SysId As String
    ''' <summary>
    ''' Nullable, so FST_Benutzer may be Nothing when no user is assigned.
    ''' </summary>
    Public Property BenutzerUID As Nullable(Of Guid)
    Public Property AktivBis As Nullable(Of Date)
    Public Property BetriebUID As Guid
    Public Property Autorisierungscode As String

    Public Overridable Property ADR_Fehlzeiten As ICollection(Of ADR_Fehlzeiten)
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten)
    Public Overridable Property ADR_Zeiten1 As ICollection(Of ADR_Zeiten)
    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property NachrichtenLesevermerke As ICollection(Of NachrichtenLesevermerke)

End Class
