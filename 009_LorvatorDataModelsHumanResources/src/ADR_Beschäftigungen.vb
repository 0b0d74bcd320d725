''' <summary>
''' Holds one employment record of a staff member as plain properties plus references to related
''' records, and answers whether a given day falls within that employment. Scalar properties carry
''' keys, period bounds, thresholds and export identifiers. Overridable reference properties point
''' to single related objects, and the ICollection properties gather the many related records
''' attached to this one. The constructor fills each collection with an empty HashSet so code can
''' add to it at once, while single references start as Nothing. IsDateInTimeOfEmployment reads only
''' Status and two pairs of period dates, so its outcome depends on which pair Status selects.
''' </summary>
Public Class ADR_Beschäftigungen

    ''' <summary>
    ''' Gives every collection property an empty HashSet before any caller touches it, so on a fresh
    ''' instance Count is 0 and Add works without a null check. Single-object references such as
    ''' FST_Firmen, ADR_Beschäftigungsvertragsdaten or ADR through ADR6 are not set here and stay
    ''' Nothing until assigned. Because the property type is ICollection, a setter can later replace
    ''' any set with another collection type, and the HashSet behaviour then no longer applies to
    ''' that property.
    ''' </summary>
    Public Sub New()
        ' While a property still holds the HashSet created here, adding an item already present is
        ' a no-op under the element type's equality, so the set holds no duplicates.
        Me.ADR_Beschäftigungsjahresdaten = New HashSet(Of ADR_Beschäftigungsjahresdaten)
        Me.ADR_Beschäftigungsmeldungen = New HashSet(Of ADR_Beschäftigungsmeldungen)
        Me.ADR_Einsetzbarkeiten = New HashSet(Of ADR_Einsetzbarkeiten)
        Me.ADR_Fehlzeiten = New HashSet(Of ADR_Fehlzeiten)
        Me.ADR_NotwendigeUnterlagen = New HashSet(Of ADR_NotwendigeUnterlagen)
        Me.ADR_Properties = New HashSet(Of ADR_Properties)
        Me.ADR_RechteFunktionen = New HashSet(Of ADR_RechteFunktionen)
        Me.ADR_Sollzeiten = New HashSet(Of ADR_Sollzeiten)
        Me.ADR_SollzeitenAusnahmen = New HashSet(Of ADR_SollzeitenAusnahmen)
        Me.ADR_Sprachmodelle = New HashSet(Of ADR_Sprachmodelle)
        Me.ADR_TeamZuordnungen = New HashSet(Of ADR_TeamZuordnungen)
        Me.ADR_UpAndDowns = New HashSet(Of ADR_UpAndDowns)
        Me.ADR_Sollschichtenmodelle = New HashSet(Of ADR_Sollschichtenmodelle)
        Me.ADR_Wünsche = New HashSet(Of ADR_Wünsche)
        Me.ADR_Zeiten = New HashSet(Of ADR_Zeiten)
        Me.ADR_ZeitkontoAusgleiche = New HashSet(Of ADR_ZeitkontoAusgleiche)
        Me.FST_BedienerZuordnungen = New HashSet(Of FST_BedienerZuordnungen)
        Me.Nachrichtenempfänger = New HashSet(Of Nachrichtenempfänger)
        ' Nachrichtenempfänger and Nachrichtenempfänger1 are two separate sets of the same element
        ' type. Only the numeric suffix tells these relations apart, so choose the property by its
        ' exact name rather than by its element type.
        Me.Nachrichtenempfänger1 = New HashSet(Of Nachrichtenempfänger)
        Me.NachrichtenLesevermerke = New HashSet(Of NachrichtenLesevermerke)
        Me.Notizen = New HashSet(Of Notizen)
        Me.PrintMitarbeiterPlan = New HashSet(Of PrintMitarbeiterPlan)
        Me.Standardbedarfe = New HashSet(Of Standardbedarfe)
        ' TauschHistorie through TauschHistorie3 are four independent sets of one type, and adding
        ' an entry to one of them does not add it to the others.
        Me.TauschHistorie = New HashSet(Of TauschHistorie)
        Me.TauschHistorie1 = New HashSet(Of TauschHistorie)
        Me.TauschHistorie2 = New HashSet(Of TauschHistorie)
        Me.TauschHistorie3 = New HashSet(Of TauschHistorie)
        Me.ADR_LoginCodes = New HashSet(Of ADR_LoginCodes)
        Me.FragebogenDurchführungen = New HashSet(Of FragebogenDurchführungen)
        Me.TaskDocs = New HashSet(Of TaskDocs)
        Me.TerminTeilnehmer = New HashSet(Of TerminTeilnehmer)
        Me.ReservierungsBearbeiter = New HashSet(Of ReservierungsBearbeiter)
        Me.FST_Benutzer = New HashSet(Of FST_Benutzer)
        Me.ADR_Harmonien = New HashSet(Of ADR_Harmonien)
        Me.ADR_Harmonien1 = New HashSet(Of ADR_Harmonien)
        Me.ADR_Harmonien2 = New HashSet(Of ADR_Harmonien)
        Me.FragenUndAntworten = New HashSet(Of FragenUndAntworten)
        Me.FragenUndAntworten1 = New HashSet(Of FragenUndAntworten)
        Me.Historieneinträge = New HashSet(Of Historieneinträge)
        Me.Bewerbungen = New HashSet(Of Bewerbungen)
        Me.ProjektMitglieder = New HashSet(Of ProjektMitglieder)
        Me.ADR_Fachnoten = New HashSet(Of ADR_Fachnoten)
        Me.FragebogenErfassungen = New HashSet(Of FragebogenErfassungen)
        Me.FragebogenErfassungen1 = New HashSet(Of FragebogenErfassungen)
        Me.FragebogenErfassungen2 = New HashSet(Of FragebogenErfassungen)
        Me.Ereignisse = New HashSet(Of Ereignisse)
        Me.Ereignisse1 = New HashSet(Of Ereignisse)
        Me.Ereignisse2 = New HashSet(Of Ereignisse)
        Me.Notizen1 = New HashSet(Of Notizen)
        Me.ADR_Monatsdaten = New HashSet(Of ADR_Monatsdaten)
        Me.ADR_Vorschüsse = New HashSet(Of ADR_Vorschüsse)
        Me.ADR_Vorschüsse1 = New HashSet(Of ADR_Vorschüsse)
        Me.ADR_Abrechnungsmodelle = New HashSet(Of ADR_Abrechnungsmodelle)
        Me.Sprintteilnehmer = New HashSet(Of Sprintteilnehmer)
        Me.FST_Projekte = New HashSet(Of FST_Projekte)
        Me.FST_Projekte1 = New HashSet(Of FST_Projekte)
        Me.ADR_Lehrjahre = New HashSet(Of ADR_Lehrjahre)
        Me.ADR_Arbeitswege = New HashSet(Of ADR_Arbeitswege)
        Me.Splittbuchungen = New HashSet(Of Splittbuchungen)
        Me.BesondereTage = New HashSet(Of BesondereTage)
        Me.Planzahlen = New HashSet(Of Planzahlen)
        Me.TerminVotings = New HashSet(Of TerminVotings)
        Me.ADR_UpAndDowns1 = New HashSet(Of ADR_UpAndDowns)
        Me.ADR_Aktendokumente = New HashSet(Of ADR_Aktendokumente)
        Me.ADR_Aktendokumente1 = New HashSet(Of ADR_Aktendokumente)
        Me.Konten = New HashSet(Of Konten)
        Me.Kunden = New HashSet(Of Kunden)
        Me.TaskActions = New HashSet(Of TaskActions)
        Me.TaskVorlagen = New HashSet(Of TaskVorlagen)
        Me.TaskVorlagenActions = New HashSet(Of TaskVorlagenActions)
        Me.SyncMasters = New HashSet(Of SyncMasters)
        Me.SyncMasters1 = New HashSet(Of SyncMasters)
        Me.SyncMasters2 = New HashSet(Of SyncMasters)
        Me.ProContras = New HashSet(Of ProContras)
        Me.ProContras1 = New HashSet(Of ProContras)
        Me.ProContras2 = New HashSet(Of ProContras)
        Me.TaskActions1 = New HashSet(Of TaskActions)
        Me.Protokolle = New HashSet(Of Protokolle)
        Me.EventTeilnehmer = New HashSet(Of EventTeilnehmer)
        Me.EventTeilnehmer1 = New HashSet(Of EventTeilnehmer)
        Me.Lizenzschlüssel = New HashSet(Of Lizenzschlüssel)
        Me.Tokens = New HashSet(Of Tokens)
        Me.SystemOrdner = New HashSet(Of SystemOrdner)
        Me.Versandinfos = New HashSet(Of Versandinfos)
        Me.Mails = New HashSet(Of Mails)
        Me.Personen = New HashSet(Of Personen)
        Me.Personenteilnahmen = New HashSet(Of Personenteilnahmen)
        Me.Personenteilnahmen1 = New HashSet(Of Personenteilnahmen)
        Me.PostAntworten = New HashSet(Of PostAntworten)
        Me.PostLesevermerke = New HashSet(Of PostLesevermerke)
        Me.Posts = New HashSet(Of Posts)
        Me.ADR_Vertretungen = New HashSet(Of ADR_Vertretungen)
        Me.ADR_Vertretungen1 = New HashSet(Of ADR_Vertretungen)
        Me.MailsLesevermerke = New HashSet(Of MailsLesevermerke)
        Me.Kundenprojektteilnehmer = New HashSet(Of Kundenprojektteilnehmer)
        ' Only the suffixed ADR_Rollen1 exists in this class, with no unsuffixed ADR_Rollen
        ' collection, so code that expects the plain name will not compile against this class.
        Me.ADR_Rollen1 = New HashSet(Of ADR_Rollen)
        Me.Agenden = New HashSet(Of Agenden)
        Me.Buchungen = New HashSet(Of Buchungen)
        Me.Buchungen1 = New HashSet(Of Buchungen)
        Me.ADR_Präsenzen = New HashSet(Of ADR_Präsenzen)
        Me.Verträge = New HashSet(Of Verträge)
        Me.Pläne = New HashSet(Of Pläne)
        Me.Einsatzübernahmen = New HashSet(Of Einsatzübernahmen)
        Me.Tagesstückelungen = New HashSet(Of Tagesstückelungen)
        Me.Lesevermerke = New HashSet(Of Lesevermerke)
        Me.Tasks = New HashSet(Of Tasks)
        Me.Tasks1 = New HashSet(Of Tasks)
        Me.Tasks2 = New HashSet(Of Tasks)
        Me.Tasks3 = New HashSet(Of Tasks)
        Me.Pins = New HashSet(Of Pins)
        Me.NotificationsProtokolle = New HashSet(Of NotificationsProtokolle)
        Me.Anhänge = New HashSet(Of Anhänge)
        Me.StickerLinks = New HashSet(Of StickerLinks)
        Me.Erinnerungen = New HashSet(Of Erinnerungen)
        Me.SimpleListItems = New HashSet(Of SimpleListItems)
        Me.SimpleListItems1 = New HashSet(Of SimpleListItems)
        Me.Eventbearbeiter = New HashSet(Of Eventbearbeiter)
        Me.Abrechnungsläufe = New HashSet(Of Abrechnungsläufe)
        Me.Abrechnungen = New HashSet(Of Abrechnungen)
        Me.DienstfahrtTeilnehmer = New HashSet(Of DienstfahrtTeilnehmer)
        Me.ADR_Lohndaten = New HashSet(Of ADR_Lohndaten)
        Me.Tischpläne = New HashSet(Of Tischpläne)
        Me.Raumreservierungen = New HashSet(Of Raumreservierungen)
        Me.Raumreservierungen1 = New HashSet(Of Raumreservierungen)
        Me.SimpleListItems2 = New HashSet(Of SimpleListItems)
        Me.SimpleListItems3 = New HashSet(Of SimpleListItems)
        Me.SimpleLists = New HashSet(Of SimpleLists)
        Me.SimpleLists1 = New HashSet(Of SimpleLists)
        Me.SimpleLists2 = New HashSet(Of SimpleLists)
        Me.EventFunctions = New HashSet(Of EventFunctions)
        Me.ADR_Verfügbarkeiten = New HashSet(Of ADR_Verfügbarkeiten)
        Me.ADR_Verfügbarkeiten1 = New HashSet(Of ADR_Verfügbarkeiten)
        Me.ADR_Favoriten = New HashSet(Of ADR_Favoriten)
        Me.ADR_Einsetzbarkeitstage = New HashSet(Of ADR_Einsetzbarkeitstage)
        Me.ADR_Rechte = New HashSet(Of ADR_Rechte)
        Me.FST_Tätigkeitspreise = New HashSet(Of FST_Tätigkeitspreise)
        Me.ADR_Arbeitsregelungen = New HashSet(Of ADR_Arbeitsregelungen)
        Me.Aufgabenmappen = New HashSet(Of Aufgabenmappen)
        Me.Aufgabenmappen1 = New HashSet(Of Aufgabenmappen)
        Me.Epics = New HashSet(Of Epics)
        Me.Epics1 = New HashSet(Of Epics)
        ' This is the last collection initialized. Any new collection property added to the class
        ' needs its own line in this constructor; otherwise it starts as Nothing, and the first
        ' Add throws a NullReferenceException.
        Me.ADR_Lohnbestandteile = New HashSet(Of ADR_Lohnbestandteile)
    End Sub

    ''' <summary>
    ''' BeschäftigungUID and the integer BeschäftigungId are two distinct identifiers. Nothing in
    ''' this class keeps them in step, and a new instance holds Guid.Empty and 0 until they are
    ''' assigned.
    ''' </summary>
    Public Property BeschäftigungUID As Guid
    Public Property BeschäftigungId As Integer
    ''' <summary>
    ''' This key is a non-nullable Guid, so an unset value reads as Guid.Empty rather than Nothing.
    ''' The same holds for every plain Guid property below, unlike the Nullable(Of Guid) ones.
    ''' </summary>
    Public Property MitarbeiterUID As Guid
    ''' <summary>
    ''' Status is held as an Integer but is compared against
    ''' HumanResourcesEnums.Beschäftigungsstatus in IsDateInTimeOfEmployment. Only the Probezeit
    ''' value switches that method to the ProbeVon/ProbeBis bounds, and every other number uses
    ''' Von/Bis.
    ''' </summary>
    Public Property Status As Integer
    ''' <summary>
    ''' ProbeVon and ProbeBis bound the period while Status is Probezeit. Nothing on either side
    ''' leaves that side open in IsDateInTimeOfEmployment.
    ''' </summary>
    Public Property ProbeVon As Nullable(Of Date)
    Public Property ProbeBis As Nullable(Of Date)
    ''' <summary>
    ''' Von and Bis bound the period for any status other than Probezeit. Both ends are inclusive,
    ''' and Nothing means there is no limit on that side.
    ''' </summary>
    Public Property Von As Nullable(Of Date)
    Public Property Bis As Nullable(Of Date)
    Public Property Bezeichnung As String
    Public Property AbrechnungsmodellUID As Guid
    Public Property FirmaUID As Guid
    Public Property KostenstelleUID As Guid
    Public Property MitarbeitergruppeUID As Guid
    Public Property Notiz As String
    ''' <summary>
    ''' SortPrefix, SortId and Sortiertext further down are independent fields, and this class does
    ''' not build any one of them from the others.
    ''' </summary>
    Public Property SortPrefix As String
    Public Property SortId As Integer
    ''' <summary>
    ''' VorgesetzterUID is nullable, so a missing superior is Nothing rather than Guid.Empty. The
    ''' same applies to the two Ausbilder keys and the two Beurteiler keys below.
    ''' </summary>
    Public Property VorgesetzterUID As Nullable(Of Guid)
    Public Property Position As String
    Public Property Ausbilder1UID As Nullable(Of Guid)
    Public Property Ausbilder2UID As Nullable(Of Guid)
    Public Property Beurteiler1UID As Nullable(Of Guid)
    Public Property Beurteiler2UID As Nullable(Of Guid)
    Public Property StempelmodellUID As Guid
    Public Property ExportIdLohnManagerMitarbeiter As String
    Public Property ExportIdLohnManagerBeschäftigung As String
    Public Property ExportIdDatev As String
    Public Property ExportIdBedienernummer As String
    ''' <summary>
    ''' These four threshold values are read together. As Doubles they all default to 0 on a new
    ''' instance, so they start equal until set.
    ''' </summary>
    Public Property AmpelAbStundenminus2 As Double
    Public Property AmpelAbStundenminus1 As Double
    Public Property AmpelAbStundenplus1 As Double
    Public Property AmpelAbStundenplus2 As Double
    Public Property Zeitkontoart As Integer
    Public Property ImAushangManagerAnzeigen As Boolean
    Public Property StammbetriebUID As Guid
    Public Property StammabteilungUID As Guid
    Public Property StammarbeitsplatzUID As Guid
    Public Property StammtätigkeitUID As Guid
    Public Property Mitarbeitertyp As Integer
    Public Property Mitarbeiterkategorie As Integer
    ''' <summary>
    ''' IsDateInTimeOfEmployment does not read Storno, so a record with Storno set to True still
    ''' reports days within its bounds as in range. Callers that care about this flag must test it
    ''' themselves.
    ''' </summary>
    Public Property Storno As Boolean
    Public Property UrlaubsanfrageAnUID As Guid
    ''' <summary>
    ''' ZeitkontoVon and ZeitkontoBis form a date pair separate from Von/Bis and ProbeVon/ProbeBis,
    ''' and IsDateInTimeOfEmployment does not consult them.
    ''' </summary>
    Public Property ZeitkontoVon As Nullable(Of Date)
    Public Property ZeitkontoBis As Nullable(Of Date)
    Public Property Erfassungsstatus As Integer
    Public Property MitarbeiterSortiergruppeUID As Guid
    ''' <summary>
    ''' These Min/Max pairs cover days, earnings and hours per year, month and week. They all
    ''' default to 0, and this class does not check that a Min stays at or below its Max.
    ''' </summary>
    Public Property JahrestageMax As Double
    Public Property JahrestageMin As Double
    Public Property MonatstageMax As Double
    Public Property MonatstageMin As Double
    Public Property WochentageMax As Double
    Public Property WochentageMin As Double
    Public Property MonatsverdienstMax As Double
    Public Property MonatsverdienstMin As Double
    Public Property JahresstundenMax As Double
    Public Property JahresstundenMin As Double
    Public Property MonatsstundenMax As Double
    Public Property MonatsstundenMin As Double
    Public Property WochenstundenMax As Double
    Public Property WochenstundenMin As Double
    Public Property Sortiertext As String
    Public Property Sprachausgabe As Integer
    ''' <summary>
    ''' STUID and SVUID are nullable keys that sit beside the single references
    ''' ADR_BeschäftigungenSTDaten and ADR_BeschäftigungenSVDaten further down. This class does not
    ''' keep a key and its reference object in step.
    ''' </summary>
    Public Property STUID As Nullable(Of Guid)
    Public Property SVUID As Nullable(Of Guid)
    Public Property Sichtbarkeitsberechtigung As Integer
    ''' <summary>
    ''' ProbezeitEnde and ProbezeitDauer stand apart from ProbeBis. IsDateInTimeOfEmployment ends
    ''' the probation range at ProbeBis only, so setting ProbezeitEnde alone does not change its
    ''' result.
    ''' </summary>
    Public Property ProbezeitEnde As Nullable(Of Date)
    Public Property ProbezeitDauer As Nullable(Of Double)
    ''' <summary>
    ''' DokumenteOrdner, DokumentePräfix and DokumenteSuffix are plain strings that start as
    ''' Nothing, and nothing in this class combines them.
    ''' </summary>
    Public Property DokumenteOrdner As String
    Public Property DokumentePräfix As String
    Public Property DokumenteSuffix As String
    Public Property Farbe As Integer
    Public Property BetriebszugehörigSeit As Nullable(Of Date)
    Public Property BranchenzugehörigSeit As Nullable(Of Date)
    Public Property UrlaubswartefristBis As Nullable(Of Date)

    ''' <summary>
    ''' Single related objects start as Nothing, because the constructor only creates collections.
    ''' Check for Nothing before dereferencing any of these.
    ''' </summary>
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    ''' <summary>
    ''' Each Stamm reference has the same type as its plain counterpart (Abteilungen, Arbeitsplätze,
    ''' Betriebe, Tätigkeiten) but is a separate property. The Stamm keys above, such as
    ''' StammabteilungUID, are plain Guids held beside these references.
    ''' </summary>
    Public Overridable Property FST_AbteilungenStamm As FST_Abteilungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_ArbeitsplätzeStamm As FST_Arbeitsplätze
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_BetriebeStamm As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property FST_Mitarbeitergruppen As FST_Mitarbeitergruppen
    Public Overridable Property FST_MitarbeiterSortiergruppen As FST_MitarbeiterSortiergruppen
    Public Overridable Property FST_Stempelmodelle As FST_Stempelmodelle
    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
    Public Overridable Property FST_TätigkeitenStamm As FST_Tätigkeiten
    ''' <summary>
    ''' From here on, the ICollection properties are the sets created in the constructor,
    ''' interleaved with a few single-object references such as the one two lines below.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungsjahresdaten As ICollection(Of ADR_Beschäftigungsjahresdaten)
    Public Overridable Property ADR_Beschäftigungsmeldungen As ICollection(Of ADR_Beschäftigungsmeldungen)
    ''' <summary>
    ''' This is a single object, not a collection, so it is Nothing on a new instance even though
    ''' the properties around it hold empty sets.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungsvertragsdaten As ADR_Beschäftigungsvertragsdaten
    Public Overridable Property ADR_Einsetzbarkeiten As ICollection(Of ADR_Einsetzbarkeiten)
    Public Overridable Property ADR_Fehlzeiten As ICollection(Of ADR_Fehlzeiten)
    Public Overridable Property ADR_NotwendigeUnterlagen As ICollection(Of ADR_NotwendigeUnterlagen)
    Public Overridable Property ADR_Properties As ICollection(Of ADR_Properties)
    Public Overridable Property ADR_RechteFunktionen As ICollection(Of ADR_RechteFunktionen)
    Public Overridable Property ADR_Sollzeiten As ICollection(Of ADR_Sollzeiten)
    Public Overridable Property ADR_SollzeitenAusnahmen As ICollection(Of ADR_SollzeitenAusnahmen)
    Public Overridable Property ADR_Sprachmodelle As ICollection(Of ADR_Sprachmodelle)
    Public Overridable Property ADR_TeamZuordnungen As ICollection(Of ADR_TeamZuordnungen)
    Public Overridable Property ADR_UpAndDowns As ICollection(Of ADR_UpAndDowns)
    Public Overridable Property ADR_Sollschichtenmodelle As ICollection(Of ADR_Sollschichtenmodelle)
    Public Overridable Property ADR_Wünsche As ICollection(Of ADR_Wünsche)
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten)
    Public Overridable Property ADR_ZeitkontoAusgleiche As ICollection(Of ADR_ZeitkontoAusgleiche)
    Public Overridable Property FST_BedienerZuordnungen As ICollection(Of FST_BedienerZuordnungen)
    Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger)
    Public Overridable Property Nachrichtenempfänger1 As ICollection(Of Nachrichtenempfänger)
    Public Overridable Property NachrichtenLesevermerke As ICollection(Of NachrichtenLesevermerke)
    Public Overridable Property Notizen As ICollection(Of Notizen)
    Public Overridable Property PrintMitarbeiterPlan As ICollection(Of PrintMitarbeiterPlan)
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe)
    Public Overridable Property TauschHistorie As ICollection(Of TauschHistorie)
    Public Overridable Property TauschHistorie1 As ICollection(Of TauschHistorie)
    Public Overridable Property TauschHistorie2 As ICollection(Of TauschHistorie)
    Public Overridable Property TauschHistorie3 As ICollection(Of TauschHistorie)
    ''' <summary>
    ''' The names of these single references match the nullable STUID and SVUID keys. Both start as
    ''' Nothing, and this class does not link them to those keys.
    ''' </summary>
    Public Overridable Property ADR_BeschäftigungenSTDaten As ADR_BeschäftigungenSTDaten
    Public Overridable Property ADR_BeschäftigungenSVDaten As ADR_BeschäftigungenSVDaten
    Public Overridable Property ADR_LoginCodes As ICollection(Of ADR_LoginCodes)
    Public Overridable Property FragebogenDurchführungen As ICollection(Of FragebogenDurchführungen)
    Public Overridable Property TaskDocs As ICollection(Of TaskDocs)
    Public Overridable Property TerminTeilnehmer As ICollection(Of TerminTeilnehmer)
    Public Overridable Property ReservierungsBearbeiter As ICollection(Of ReservierungsBearbeiter)
    Public Overridable Property FST_Benutzer As ICollection(Of FST_Benutzer)
    Public Overridable Property ADR_Harmonien As ICollection(Of ADR_Harmonien)
    Public Overridable Property ADR_Harmonien1 As ICollection(Of ADR_Harmonien)
    Public Overridable Property ADR_Harmonien2 As ICollection(Of ADR_Harmonien)
    Public Overridable Property FragenUndAntworten As ICollection(Of FragenUndAntworten)
    Public Overridable Property FragenUndAntworten1 As ICollection(Of FragenUndAntworten)
    Public Overridable Property Historieneinträge As ICollection(Of Historieneinträge)
    Public Overridable Property Bewerbungen As ICollection(Of Bewerbungen)
    Public Overridable Property ProjektMitglieder As ICollection(Of ProjektMitglieder)
    Public Overridable Property ADR_Fachnoten As ICollection(Of ADR_Fachnoten)
    Public Overridable Property FragebogenErfassungen As ICollection(Of FragebogenErfassungen)
    Public Overridable Property FragebogenErfassungen1 As ICollection(Of FragebogenErfassungen)
    Public Overridable Property FragebogenErfassungen2 As ICollection(Of FragebogenErfassungen)
    Public Overridable Property Ereignisse As ICollection(Of Ereignisse)
    Public Overridable Property Ereignisse1 As ICollection(Of Ereignisse)
    Public Overridable Property Ereignisse2 As ICollection(Of Ereignisse)
    Public Overridable Property Notizen1 As ICollection(Of Notizen)
    Public Overridable Property ADR_Monatsdaten As ICollection(Of ADR_Monatsdaten)
    Public Overridable Property ADR_Vorschüsse As ICollection(Of ADR_Vorschüsse)
    Public Overridable Property ADR_Vorschüsse1 As ICollection(Of ADR_Vorschüsse)
    Public Overridable Property ADR_Abrechnungsmodelle As ICollection(Of ADR_Abrechnungsmodelle)
    Public Overridable Property Sprintteilnehmer As ICollection(Of Sprintteilnehmer)
    Public Overridable Property FST_Projekte As ICollection(Of FST_Projekte)
    Public Overridable Property FST_Projekte1 As ICollection(Of FST_Projekte)
    Public Overridable Property ADR_Lehrjahre As ICollection(Of ADR_Lehrjahre)
    Public Overridable Property ADR_Arbeitswege As ICollection(Of ADR_Arbeitswege)
    Public Overridable Property Splittbuchungen As ICollection(Of Splittbuchungen)
    Public Overridable Property BesondereTage As ICollection(Of BesondereTage)
    Public Overridable Property Planzahlen As ICollection(Of Planzahlen)
    Public Overridable Property TerminVotings As ICollection(Of TerminVotings)
    Public Overridable Property ADR_UpAndDowns1 As ICollection(Of ADR_UpAndDowns)
    Public Overridable Property ADR_Aktendokumente As ICollection(Of ADR_Aktendokumente)
    Public Overridable Property ADR_Aktendokumente1 As ICollection(Of ADR_Aktendokumente)
    Public Overridable Property Konten As ICollection(Of Konten)
    Public Overridable Property Kunden As ICollection(Of Kunden)
    Public Overridable Property TaskActions As ICollection(Of TaskActions)
    Public Overridable Property TaskVorlagen As ICollection(Of TaskVorlagen)
    Public Overridable Property TaskVorlagenActions As ICollection(Of TaskVorlagenActions)
    Public Overridable Property SyncMasters As ICollection(Of SyncMasters)
    Public Overridable Property SyncMasters1 As ICollection(Of SyncMasters)
    Public Overridable Property SyncMasters2 As ICollection(Of SyncMasters)
    Public Overridable Property ProContras As ICollection(Of ProContras)
    Public Overridable Property ProContras1 As ICollection(Of ProContras)
    Public Overridable Property ProContras2 As ICollection(Of ProContras)
    Public Overridable Property TaskActions1 As ICollection(Of TaskActions)
    Public Overridable Property Protokolle As ICollection(Of Protokolle)
    Public Overridable Property EventTeilnehmer As ICollection(Of EventTeilnehmer)
    Public Overridable Property EventTeilnehmer1 As ICollection(Of EventTeilnehmer)
    Public Overridable Property Lizenzschlüssel As ICollection(Of Lizenzschlüssel)
    Public Overridable Property Tokens As ICollection(Of Tokens)
    ''' <summary>
    ''' ADR through ADR6 are seven separate references of the same type, each starting as Nothing.
    ''' Only the numeric suffix distinguishes them.
    ''' </summary>
    Public Overridable Property ADR As ADR
    Public Overridable Property ADR1 As ADR
    Public Overridable Property ADR2 As ADR
    Public Overridable Property ADR3 As ADR
    Public Overridable Property ADR4 As ADR
    Public Overridable Property ADR5 As ADR
    Public Overridable Property ADR6 As ADR
    Public Overridable Property SystemOrdner As ICollection(Of SystemOrdner)
    Public Overridable Property Versandinfos As ICollection(Of Versandinfos)
    Public Overridable Property Mails As ICollection(Of Mails)
    Public Overridable Property Personen As ICollection(Of Personen)
    Public Overridable Property Personenteilnahmen As ICollection(Of Personenteilnahmen)
    Public Overridable Property Personenteilnahmen1 As ICollection(Of Personenteilnahmen)
    Public Overridable Property PostAntworten As ICollection(Of PostAntworten)
    Public Overridable Property PostLesevermerke As ICollection(Of PostLesevermerke)
    Public Overridable Property Posts As ICollection(Of Posts)
    Public Overridable Property ADR_Vertretungen As ICollection(Of ADR_Vertretungen)
    Public Overridable Property ADR_Vertretungen1 As ICollection(Of ADR_Vertretungen)
    Public Overridable Property MailsLesevermerke As ICollection(Of MailsLesevermerke)
    Public Overridable Property Kundenprojektteilnehmer As ICollection(Of Kundenprojektteilnehmer)
    Public Overridable Property ADR_Rollen1 As ICollection(Of ADR_Rollen)
    Public Overridable Property Agenden As ICollection(Of Agenden)
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
    Public Overridable Property Buchungen1 As ICollection(Of Buchungen)
    Public Overridable Property ADR_Präsenzen As ICollection(Of ADR_Präsenzen)
    Public Overridable Property Verträge As ICollection(Of Verträge)
    Public Overridable Property Pläne As ICollection(Of Pläne)
    Public Overridable Property Einsatzübernahmen As ICollection(Of Einsatzübernahmen)
    Public Overridable Property Tagesstückelungen As ICollection(Of Tagesstückelungen)
    Public Overridable Property Lesevermerke As ICollection(Of Lesevermerke)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Tasks1 As ICollection(Of Tasks)
    Public Overridable Property Tasks2 As ICollection(Of Tasks)
    Public Overridable Property Tasks3 As ICollection(Of Tasks)
    Public Overridable Property Pins As ICollection(Of Pins)
    Public Overridable Property NotificationsProtokolle As ICollection(Of NotificationsProtokolle)
    Public Overridable Property Anhänge As ICollection(Of Anhänge)
    Public Overridable Property StickerLinks As ICollection(Of StickerLinks)
    Public Overridable Property Erinnerungen As ICollection(Of Erinnerungen)
    Public Overridable Property SimpleListItems As ICollection(Of SimpleListItems)
    Public Overridable Property SimpleListItems1 As ICollection(Of SimpleListItems)
    Public Overridable Property Eventbearbeiter As ICollection(Of Eventbearbeiter)
    Public Overridable Property Abrechnungsläufe As ICollection(Of Abrechnungsläufe)
    ''' <summary>
    ''' FST_Abrechnungsmodelle is a single reference, whereas ADR_Abrechnungsmodelle above is a
    ''' collection. AbrechnungsmodellUID is a plain Guid, so it reads Guid.Empty when unset, while
    ''' this reference reads Nothing.
    ''' </summary>
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
    Public Overridable Property Abrechnungen As ICollection(Of Abrechnungen)
    Public Overridable Property DienstfahrtTeilnehmer As ICollection(Of DienstfahrtTeilnehmer)
    Public Overridable Property ADR_Lohndaten As ICollection(Of ADR_Lohndaten)
    Public Overridable Property Tischpläne As ICollection(Of Tischpläne)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen)
    Public Overridable Property Raumreservierungen1 As ICollection(Of Raumreservierungen)
    Public Overridable Property SimpleListItems2 As ICollection(Of SimpleListItems)
    Public Overridable Property SimpleListItems3 As ICollection(Of SimpleListItems)
    Public Overridable Property SimpleLists As ICollection(Of SimpleLists)
    Public Overridable Property SimpleLists1 As ICollection(Of SimpleLists)
    Public Overridable Property SimpleLists2 As ICollection(Of SimpleLists)
    Public Overridable Property EventFunctions As ICollection(Of EventFunctions)
    Public Overridable Property ADR_Verfügbarkeiten As ICollection(Of ADR_Verfügbarkeiten)
    Public Overridable Property ADR_Verfügbarkeiten1 As ICollection(Of ADR_Verfügbarkeiten)
    Public Overridable Property ADR_Favoriten As ICollection(Of ADR_Favoriten)
    Public Overridable Property ADR_Einsetzbarkeitstage As ICollection(Of ADR_Einsetzbarkeitstage)
    Public Overridable Property ADR_Rechte As ICollection(Of ADR_Rechte)
    Public Overridable Property FST_Tätigkeitspreise As ICollection(Of FST_Tätigkeitspreise)
    Public Overridable Property ADR_Arbeitsregelungen As ICollection(Of ADR_Arbeitsregelungen)
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen)
    Public Overridable Property Aufgabenmappen1 As ICollection(Of Aufgabenmappen)
    Public Overridable Property Epics As ICollection(Of Epics)
    Public Overridable Property Epics1 As ICollection(Of Epics)
    Public Overridable Property ADR_Lohnbestandteile As ICollection(Of ADR_Lohnbestandteile)

    ''' <summary>
    ''' Returns True when day lies within the employment's active period, with both bounds
    ''' inclusive. The period comes from ProbeVon/ProbeBis while Status equals Probezeit and from
    ''' Von/Bis otherwise; the pair not chosen is ignored entirely. A missing bound is open, so when
    ''' both chosen bounds are Nothing every day is accepted. The comparison uses the full Date
    ''' value, including the time of day.
    ''' </summary>
    Public Function IsDateInTimeOfEmployment(day As Date) As Boolean

        ' Both bounds are chosen by the same Status test, so start and end always come from one
        ' pair. Example: with Status Probezeit, ProbeVon Nothing and Von on the 1st, a day before
        ' the 1st still counts, because only ProbeVon is checked.
        Dim startDate As Nullable(Of Date) = If(Me.Status = HumanResourcesEnums.Beschäftigungsstatus.Probezeit, Me.ProbeVon, Me.Von)
        ' If ProbeBis is Nothing while Status is Probezeit, the end is open even when Bis is set.
        Dim endDate As Nullable(Of Date) = If(Me.Status = HumanResourcesEnums.Beschäftigungsstatus.Probezeit, Me.ProbeBis, Me.Bis)

        ' Not day > end is the same as day <= end, which makes the end inclusive. Example: with
        ' the start on the 1st and the end on the 30th at midnight, the 30th at midnight passes
        ' and the 31st fails. The 30th at a later time of day also fails, because it is greater
        ' than the stored end.
        Return ((Not startDate.HasValue OrElse day >= startDate.Value) AndAlso (Not endDate.HasValue OrElse Not day > endDate.Value))
    End Function

End Class
