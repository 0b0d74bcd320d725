''' <summary>
''' Planned figure for a business and department: BetriebUID and AbteilungUID are required,
''' while the category, group and account keys are optional.
''' </summary>
Public Class Planzahlen

    ''' <summary>
    ''' Starts with an empty set so days can be added to a new, unsaved entity without a null
    ''' check.
    ''' </summary>
    Public Sub New()
        Me.PlanzahlenTage = New HashSet(Of PlanzahlenTage)
    End Sub

    Public Property PlanzahlUID As System.Guid

    Public Property KategorieUID As Nullable(Of System.Guid)

    Public Property GruppeUID As Nullable(Of System.Guid)

    Public Property KontoUID As Nullable(Of System.Guid)

    Public Property KontoGruppeUID As Nullable(Of System.Guid)

    Public Property KontoKategorieUID As Nullable(Of System.Guid)

    Public Property BetriebUID As System.Guid

    Public Property AbteilungUID As System.Guid

    Public Property ErstellerUID As System.Guid

    Public Property Bezeichnung As String

    ''' <summary>
    ''' Kurz-Bezeichnung der Planzahl
    ''' </summary>
    Public Property Kürzel As String

    ''' <summary>
    ''' Sortierung der Listen-Einträge
    ''' </summary>
    Public Property SortId As Integer

    ''' <summary>
    ''' 0 = Rot
    ''' 1 = Orange
    ''' 2 = Gelb
    ''' 3 = Grau
    ''' 4 = Hellblau
    ''' 5 = Dunkelblau
    ''' 6 = Grün
    ''' 7 = Dunkelgrün
    ''' 8 = Lila
    ''' 9 = Dunkelrot
    ''' </summary>
    Public Property Farbe As Integer

    ''' <summary>
    ''' 0 = Kategorie Planzahl
    ''' 1 = Gruppen Planzahl
    ''' 2 = Loopende Planzahl (Konto)
    ''' 3 = Konto Planzahl
    ''' </summary>
    Public Property PlanzahlTyp As Integer

    ''' <summary>
    ''' Amounts are Single here, but PlanzahlenTage holds Decimal. Single to Decimal is
    ''' narrowing, so under Option Strict copying them needs CDec.
    ''' </summary>
    Public Property BetragNetto As Single

    Public Property BetragMwSt As Single

    Public Property BetragBrutto As Single

    ''' <summary>
    ''' 0 = Tag
    ''' 1 = Woche
    ''' 2 = Monat
    ''' 3 = Jahr
    ''' </summary>
    Public Property ZeitraumIntervall As Integer

    ''' <summary>
    ''' Informationstext zur Planzahl
    ''' </summary>
    Public Property PlanInfo As String


    ''' <summary>
    ''' 0 = Permanent
    ''' 1 = Saisonal
    ''' 2 = Sporadisch
    ''' </summary>
    Public Property Ziellevel As Integer


    ''' <summary>
    ''' 0 = durchschnittliche Verbesserung
    ''' 1 = prozentuale Verbesserung
    ''' </summary>
    Public Property VerbesserungTyp As Integer


    ''' <summary>
    ''' Unterschreitung derer die Plandaten erzielt werden müssen.
    ''' </summary>
    Public Property Unterschreitung1 As Single

    ''' <summary>
    ''' Unterschreitung derer die Plandaten erzielt werden müssen.
    ''' </summary>
    Public Property Unterschreitung2 As Single

    ''' <summary>
    ''' Überschreitung derer die Plandaten erzielt werden müssen.
    ''' </summary>
    Public Property Überschreitung1 As Single

    ''' <summary>
    ''' Überschreitung derer die Plandaten erzielt werden müssen.
    ''' </summary>
    Public Property Überschreitung2 As Single


    Public Property ErstelltAm As Date

    ''' <summary>
    ''' 0 = Nur dem Ersteller sichtbar
    ''' 1 = Für alle sichtbar (optional in Abteilung eingrenzen)
    ''' 2 = Vorgabewert für Zugewiesene Planzahlen
    ''' </summary>
    Public Property Sichtbarkeitslevel As Integer

    ''' <summary>
    ''' Both validity bounds are required dates, so a plan figure cannot be open-ended.
    ''' </summary>
    Public Property GültigVon As Date

    Public Property GültigBis As Date

    ''' <summary>
    ''' <para>Wird berechnet und aktualisiert.</para>
    ''' </summary>
    Public Property PlanbetragBrutto As Single

    ''' <summary>
    ''' <para>Wird berechnet und aktualisiert.</para>
    ''' </summary>
    Public Property PlanbetragMwSt As Single

    ''' <summary>
    ''' <para>Wird berechnet und aktualisiert.</para>
    ''' </summary>
    Public Property PlanbetragNetto As Single


    ' Navigation 

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property Gruppen As Gruppen

    ''' <summary>
    ''' A second relationship to Gruppen, separate from the one above. Kategorien1 relates to
    ''' Kategorien the same way.
    ''' </summary>
    Public Overridable Property Gruppen1 As Gruppen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property Kategorien1 As Kategorien

    Public Overridable Property Konten As Konten

    ''' <summary>
    ''' Overridable so Entity Framework can lazy-load the days; the other navigations here
    ''' behave the same.
    ''' </summary>
    Public Overridable Property PlanzahlenTage As ICollection(Of PlanzahlenTage)

End Class
