' Plain data classes for records tied to an employment: exceptions to planned working time,
' language-model assignments, team memberships and rated entries. Each class pairs Guid key fields
' with Overridable reference properties to related objects, and nothing in these classes keeps a
' Guid and its matching reference in step. No member validates ranges, ordering or required
' values, so callers own those rules.
Imports System.ComponentModel.DataAnnotations
Imports Enums.HumanResources

''' <summary>
''' One exception to target times for an employment. The optional Guid fields narrow it to a
''' workplace, activity, time type or period, and each stays Nothing when unused.
''' </summary>
Public Class ADR_SollzeitenAusnahmen
    Public Property SollzeitenAusnahmeUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property ArbeitsplatzUID As Nullable(Of System.Guid)
    Public Property TätigkeitUID As Nullable(Of System.Guid)
    Public Property ZeittypUID As Nullable(Of System.Guid)
    Public Property Start As Date
    ''' <summary>
    ''' Ende is Nullable while Start is not, so an exception can stay open-ended. Nothing here
    ''' checks that Ende falls after Start.
    ''' </summary>
    Public Property Ende As Nullable(Of Date)
    Public Property Pause As Double
    Public Property Bezeichnung As String
    Public Property Anpassungsmethode As Integer
    Public Property Priorität As Integer
    Public Property SollStunden As Double
    Public Property SollTage As Double
    Public Property FehlStunden As Double
    Public Property FehlTage As Double
    ''' <summary>
    ''' The seven weekday flags are independent Booleans, so a record with all of them False can
    ''' exist.
    ''' </summary>
    Public Property Montag As Boolean
    Public Property Dienstag As Boolean
    Public Property Mittwoch As Boolean
    Public Property Donnerstag As Boolean
    Public Property Freitag As Boolean
    Public Property Samstag As Boolean
    Public Property Sonntag As Boolean
    ''' <summary>
    ''' Von/Bis and ArbeitVon/ArbeitBis are optional time-of-day spans, kept apart from the
    ''' Start/Ende date range.
    ''' </summary>
    Public Property Von As Nullable(Of TimeSpan)
    Public Property Bis As Nullable(Of TimeSpan)
    Public Property ArbeitVon As Nullable(Of TimeSpan)
    Public Property ArbeitBis As Nullable(Of TimeSpan)
    Public Property Stempelstatus As Integer
    Public Property EinsätzeErstellen As Integer
    Public Property Notiz As String
    Public Property ZeitraumKategorieUID As Nullable(Of System.Guid)
    Public Property ZeitraumGruppeUID As Nullable(Of System.Guid)
    Public Property ZeitraumUID As Nullable(Of System.Guid)
    ''' <summary>
    ''' Each operator Integer sits beside the Zeitraum Guid of the same level above, and no value
    ''' range is enforced for it here.
    ''' </summary>
    Public Property ZeitraumKategorieOperator As Integer
    Public Property ZeitraumGruppeOperator As Integer
    Public Property ZeitraumOperator As Integer
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
    Public Overridable Property FST_Zeittypen As FST_Zeittypen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Zeiträume As Zeiträume
End Class

Public Class ADR_Sprachmodelle
    Public Property BeschäftigungUID As System.Guid
    Public Property SprachmodellUID As System.Guid
    ''' <summary>
    ''' GültigAb is required and GültigBis is optional, so a Nothing GültigBis leaves the assignment
    ''' without an end.
    ''' </summary>
    Public Property GültigAb As System.DateTime
    Public Property GültigBis As Nullable(Of System.DateTime)
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Sprachmodelle As FST_Sprachmodelle
End Class

Public Class ADR_TeamZuordnungen
    Public Property BeschäftigungUID As System.Guid
    Public Property TeamUID As System.Guid
    ''' <summary>
    ''' Start and Ende are both optional. Befristet is stored on its own and is not derived from
    ''' whether Ende has a value.
    ''' </summary>
    Public Property Start As Nullable(Of System.DateTime)
    Public Property Befristet As Boolean
    Public Property Ende As Nullable(Of System.DateTime)
    Public Property SortPräfix As String
    Public Property SortId As Integer
    Public Property Funktion As String
    Public Property ZeigeAushangPlanfilter As Boolean
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Teams As FST_Teams
End Class

Public Class ADR_UpAndDowns
    Public Property UpAndDownUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property Datum As System.DateTime
    Public Property Bewertung As Integer
    Public Property Bemerkung As String
    Public Property Erstellt As System.DateTime
    Public Property BenutzerUID As System.Guid
    Public Property Sichtbarkeitslevel As Integer
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Benutzer As FST_Benutzer
    ''' <summary>
    ''' A second reference of the same type as ADR_Beschäftigungen. No second Guid in this class
    ''' shows which key it follows.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
End Class
