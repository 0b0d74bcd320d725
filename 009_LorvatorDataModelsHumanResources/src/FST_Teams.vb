' Entity for a team tied to one FST_Betriebe row through BetriebUID, plus eight Overridable child
' collections that Entity Framework can lazy-load through proxies. The constructor gives each
' collection an empty HashSet, so code adding children to a newly created team needs no null
' check. The five Boolean team flags are independent of each other, and nothing in the class
' limits which combinations are allowed.
Imports Lorvator
Imports Lorvator.Conversions
Imports HumanResourcesEnums ' Einbinden

Public Class FST_Teams

    ''' <summary>
    ''' Each line matches one ICollection property below; a new collection property needs its own
    ''' line here, or it stays Nothing on new instances.
    ''' </summary>
    Public Sub New()
        Me.ADR_TeamZuordnungen = New HashSet(Of ADR_TeamZuordnungen)
        Me.Standardbedarfe = New HashSet(Of Standardbedarfe)
        Me.Ereignisse = New HashSet(Of Ereignisse)
        Me.FST_TeamsZuordnungen = New HashSet(Of FST_TeamsZuordnungen)
        Me.ProjektTeams = New HashSet(Of ProjektTeams)
        Me.TaskVorlagen = New HashSet(Of TaskVorlagen)
        Me.Tasks = New HashSet(Of Tasks)
        Me.EventFunctions = New HashSet(Of EventFunctions)
    End Sub

    Public Property TeamUID As Guid
    Public Property BetriebUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' Icon is the only nullable scalar here, so a team may lack an icon while Farbe always holds a
    ''' number.
    ''' </summary>
    Public Property Icon As Nullable(Of Integer)
    Public Property Planungsteam As Boolean
    Public Property Urlaubsteam As Boolean
    Public Property Trinkgeldteam As Boolean
    Public Property Umsatzteam As Boolean
    Public Property Projektteam As Boolean
    Public Property Storno As Boolean

    Public Overridable Property ADR_TeamZuordnungen As ICollection(Of ADR_TeamZuordnungen)
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe)
    Public Overridable Property Ereignisse As ICollection(Of Ereignisse)
    Public Overridable Property FST_TeamsZuordnungen As ICollection(Of FST_TeamsZuordnungen)
    Public Overridable Property ProjektTeams As ICollection(Of ProjektTeams)
    Public Overridable Property TaskVorlagen As ICollection(Of TaskVorlagen)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions)

End Class
