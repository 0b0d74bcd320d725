' Describes a standard requirement record with a required workplace and activity, optional keys
' for event, project, team, employment, shift and time-range filters, and creation and change
' fields. Related records are reachable both by Guid key and by Overridable object reference. Six
' collections hold detail rows and different kinds of filter entries.
Imports System.Collections
Imports System.Collections.Generic

Public Class Standardbedarfe

    ''' <summary>
    ''' All six collections start as empty HashSets, so a new instance can take details and filters
    ''' at once without null checks; a HashSet ignores an item equal to one it already holds.
    ''' </summary>
    Public Sub New()
        Me.StandardbedarfeDetails = New HashSet(Of StandardbedarfeDetails)()
        Me.StandardbedarfsfilterAnforderungen = New HashSet(Of StandardbedarfsfilterAnforderungen)()
        Me.StandardbedarfsfilterSondertage = New HashSet(Of StandardbedarfsfilterSondertage)()
        Me.StandardbedarfsfilterTagesdaten = New HashSet(Of StandardbedarfsfilterTagesdaten)()
        Me.StandardbedarfsfilterTagesinformationen = New HashSet(Of StandardbedarfsfilterTagesinformationen)()
        Me.StandardbedarfsfilterZeiträume = New HashSet(Of StandardbedarfsfilterZeiträume)()
    End Sub

    Public Property StandardbedarfUID As Guid
    Public Property Bezeichnung As String
    ''' <summary>
    ''' ArbeitsplatzUID and TätigkeitUID are plain Guid and so always hold a value, unlike the
    ''' Nullable keys below, which may be empty.
    ''' </summary>
    Public Property ArbeitsplatzUID As Guid
    Public Property TätigkeitUID As Guid
    Public Property HappeningUID As Nullable(Of Guid)
    Public Property ProjektUID As Nullable(Of Guid)
    Public Property TeamUID As Nullable(Of Guid)
    Public Property BeschäftigungUID As Nullable(Of Guid)
    Public Property SchichtUID As Nullable(Of Guid)
    Public Property GültigAb As Nullable(Of DateTime)
    Public Property GültigBis As Nullable(Of DateTime)
    Public Property Intervall As Integer
    ''' <summary>
    ''' Erstellt and Geändert each pair with the user key on the following line; all four are
    ''' Nullable and start empty.
    ''' </summary>
    Public Property Erstellt As Nullable(Of DateTime)
    Public Property ErstelltBenutzerUID As Nullable(Of Guid)
    Public Property Geändert As Nullable(Of DateTime)
    Public Property GeändertBenutzerUID As Nullable(Of Guid)
    Public Property ZeitraumKategorieUID As Nullable(Of Guid)
    Public Property ZeitraumGruppeUID As Nullable(Of Guid)
    Public Property ZeitraumUID As Nullable(Of Guid)
    ''' <summary>
    ''' The three operator fields are Integer and default to 0; each matches the Nullable category,
    ''' group or range key above.
    ''' </summary>
    Public Property ZeitraumKategorieOperator As Integer
    Public Property ZeitraumGruppeOperator As Integer
    Public Property ZeitraumOperator As Integer
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Happenings As FST_Happenings
    Public Overridable Property FST_Schichten As FST_Schichten
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
    Public Overridable Property FST_Teams As FST_Teams
    Public Overridable Property StandardbedarfeDetails As ICollection(Of StandardbedarfeDetails)
    Public Overridable Property StandardbedarfsfilterAnforderungen As ICollection(Of StandardbedarfsfilterAnforderungen)
    Public Overridable Property StandardbedarfsfilterSondertage As ICollection(Of StandardbedarfsfilterSondertage)
    Public Overridable Property StandardbedarfsfilterTagesdaten As ICollection(Of StandardbedarfsfilterTagesdaten)
    Public Overridable Property StandardbedarfsfilterTagesinformationen As ICollection(Of StandardbedarfsfilterTagesinformationen)
    Public Overridable Property StandardbedarfsfilterZeiträume As ICollection(Of StandardbedarfsfilterZeiträume)
    Public Overridable Property FST_Projekte As FST_Projekte
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Zeiträume As Zeiträume

End Class
