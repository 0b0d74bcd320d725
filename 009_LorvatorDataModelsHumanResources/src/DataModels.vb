' Plain data classes hold staff availability, per-day availability rows and subject grades, each
' identified by a Guid key. Most Guid key fields pair with an Overridable navigation property of
' the related type, so callers can reach a related record by its key or as an object. The classes
' have no logic or checks, so whatever fills them must keep each key and its navigation property
' consistent.
Imports System.ComponentModel.DataAnnotations

Public Class ADR_Einsetzbarkeiten
    Public Property EinsetzbarkeitUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property ArbeitsplatzUID As Guid
    Public Property TätigkeitUID As Guid
    Public Property Priorität As Integer
    ''' <summary>
    ''' Each weekday has a Boolean flag and a nullable From/To time pair, so a day can be flagged
    ''' with either time left as Nothing.
    ''' </summary>
    Public Property Mo As Boolean
    Public Property MoVon As TimeSpan?
    Public Property MoBis As TimeSpan?
    Public Property Di As Boolean
    Public Property DiVon As TimeSpan?
    Public Property DiBis As TimeSpan?
    Public Property Mi As Boolean
    Public Property MiVon As TimeSpan?
    Public Property MiBis As TimeSpan?
    ''' <summary>
    ''' The brackets are required because Do is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [Do] As Boolean
    Public Property DoVon As TimeSpan?
    Public Property DoBis As TimeSpan?
    Public Property Fr As Boolean
    Public Property FrVon As TimeSpan?
    Public Property FrBis As TimeSpan?
    Public Property Sa As Boolean
    Public Property SaVon As TimeSpan?
    Public Property SaBis As TimeSpan?
    Public Property So As Boolean
    Public Property SoVon As TimeSpan?
    Public Property SoBis As TimeSpan?
    Public Property Stundenlohn As Double
    Public Property Stundenkosten As Double
    Public Property Stundenpunkte As Double
    Public Property Notiz As String
    Public Property GültigVon As Date?
    Public Property GültigBis As Date?
    Public Property KostenmodellUID As Guid
    Public Property KostenmodellBenutzen As Boolean
    Public Property InPlanausdruckEinfügen As Boolean

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Kostenmodelle As FST_Kostenmodelle
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten

    ''' <summary>
    ''' The collection starts as an empty HashSet, so a new instance never returns Nothing here, and
    ''' adding the same object twice keeps one entry.
    ''' </summary>
    Public Overridable Property ADR_Einsetzbarkeitstage As ICollection(Of ADR_Einsetzbarkeitstage) = New HashSet(Of ADR_Einsetzbarkeitstage)
End Class

Public Class ADR_Einsetzbarkeitstage
    Public Property EinsetzbarkeitstagUID As Guid
    Public Property BeschäftigungUID As Guid
    ''' <summary>
    ''' This key is nullable, so a day row can belong to a Beschäftigung without being tied to any
    ''' Einsetzbarkeit.
    ''' </summary>
    Public Property EinsetzbarkeitUID As Guid?
    ''' <summary>
    ''' These flag-like fields are Integer, not Boolean, so callers compare numbers rather than True
    ''' or False.
    ''' </summary>
    Public Property IstStamm As Integer
    Public Property GültigVon As Date?
    Public Property Wochentag As Integer
    Public Property IstEinsetzbar As Integer
    Public Property EinsetzbarVon As TimeSpan?
    Public Property EinsetzbarBis As TimeSpan?

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Einsetzbarkeiten As ADR_Einsetzbarkeiten
End Class

Public Class ADR_Fachnoten
    Public Property FachnoteUID As Guid
    Public Property FachUID As Guid
    Public Property BeschäftigungUID As Guid

    ''' <summary>
    ''' LebenslaufUID has no matching navigation property, so only the station key links to
    ''' LebenslaufStationen.
    ''' </summary>
    Public Property LebenslaufUID As Guid?
    Public Property LebenslaufStationUID As Guid?

    Public Property SortId As Integer
    Public Property Note As Integer
    ''' <summary>
    ''' The range bounds are plain integers, and this class does not keep Note between them.
    ''' </summary>
    Public Property NotenbereichMin As Integer
    Public Property NotenbereichMax As Integer
    Public Property MinStelle As Integer
    Public Property MaxStelle As Integer
    Public Property Punkte As Integer
    Public Property Faktor As Integer

    Public Property NoteBezeichnung As String
    Public Property Bemerkung As String
    Public Property Kommentar As String

    Public Overridable Property LebenslaufStationen As LebenslaufStationen
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Fächer As FST_Fächer
End Class
