' Represents one absence record for an employment, with a reason, start and end each split into
' date and time of day, request and decision metadata, and start and end time-account factors. It
' references the employment, reason, deciding user and terminal. It is also referenced from seven
' separate PrintMitarbeiterPlan collections and a PostFehlzeiten collection.
Imports HumanResourcesEnums

Public Class ADR_Fehlzeiten

    ''' <summary>
    ''' Initializes all eight collections to empty sets so navigation code can add items without
    ''' null checks; the seven PrintMitarbeiterPlan collections are separate HashSet instances, so
    ''' an item added to one does not appear in another.
    ''' </summary>
    Public Sub New()
        Me.PrintMitarbeiterPlan = New HashSet(Of PrintMitarbeiterPlan)
        PrintMitarbeiterPlan1 = New HashSet(Of PrintMitarbeiterPlan)
        PrintMitarbeiterPlan2 = New HashSet(Of PrintMitarbeiterPlan)
        PrintMitarbeiterPlan3 = New HashSet(Of PrintMitarbeiterPlan)
        PrintMitarbeiterPlan4 = New HashSet(Of PrintMitarbeiterPlan)
        PrintMitarbeiterPlan5 = New HashSet(Of PrintMitarbeiterPlan)
        PrintMitarbeiterPlan6 = New HashSet(Of PrintMitarbeiterPlan)
        Me.PostFehlzeiten = New HashSet(Of PostFehlzeiten)
    End Sub

    Public Property FehlzeitUID As Guid

    Public Property BeschäftigungUID As Guid

    Public Property FehlgrundUID As Guid

    ''' <summary>
    ''' Start and end are each a date plus a TimeSpan, so a full moment is the date combined with
    ''' its time; compare both parts when checking overlapping ranges.
    ''' </summary>
    Public Property StartDatum As Date

    Public Property StartZeit As TimeSpan

    Public Property EndeDatum As Date

    Public Property EndeZeit As TimeSpan

    Public Property Angefragt As Date

    Public Property AngefragtProgramm As Integer

    Public Property AngefragtNotiz As String

    Public Property TerminalUID As Guid

    Public Property Status As Integer

    Public Property Statusnotiz As String

    ''' <summary>
    ''' The decision timestamp, program, user and answer type are nullable, so a record can exist
    ''' with no decision recorded, unlike the required request fields above.
    ''' </summary>
    Public Property AbgelehntGenehmigt As Nullable(Of Date)

    Public Property AbgelehntGenehmigtProgramm As Nullable(Of Integer)

    Public Property AbgelehntGenehmigtBenutzerUID As Nullable(Of Guid)

    Public Property Antworttyp As Nullable(Of Integer)

    Public Property ErstFolgebescheinigung As Integer

    Public Property Arbeitsunfall As Boolean

    Public Property FortbildungUID As Nullable(Of Guid)

    Public Property ZeitkontofaktorStart As Double

    Public Property ZeitkontofaktorEnde As Double

    Public Property FehlzeitGruppeUID As Guid

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property FST_Benutzer As FST_Benutzer

    Public Overridable Property FST_Fehlgründe As FST_Fehlgründe

    Public Overridable Property PrintMitarbeiterPlan As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PrintMitarbeiterPlan1 As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PrintMitarbeiterPlan2 As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PrintMitarbeiterPlan3 As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PrintMitarbeiterPlan4 As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PrintMitarbeiterPlan5 As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PrintMitarbeiterPlan6 As ICollection(Of PrintMitarbeiterPlan)

    Public Overridable Property PostFehlzeiten As ICollection(Of PostFehlzeiten)

    Public Overridable Property FST_Terminals As FST_Terminals

End Class
