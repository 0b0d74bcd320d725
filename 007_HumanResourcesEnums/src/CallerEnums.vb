' Enums that EnumNames.vb and the other parts name and no file defined. Members come from every
' use in the tree; numbers follow the casts and stored values the callers rely on, else the order.
' A second name of the same value (Name = Other) keeps each caller's spelling.

Public Enum AbrechnungsmodellDatenquellen
    Arbeitszeiten
    Fehlzeiten
    Mehrarbeit
    Buchungen
    Ausgleiche
    Leistungen
    Lohnbestandteile
    Nachtrag
    Settlement
    FolgeLandAuszahlung
    Abwesenheiten
    AnwesenheitsZeit
    Zeitkonten
    Zuschläge
    Verdienst
    Kosten
    Frei
    Arbeitszeit = Arbeitszeiten
    Fehlzeit = Fehlzeiten
    Überstunden = Mehrarbeit
    Buchung = Buchungen
    Zeitbuchungen = Buchungen
    ADRAusgleich = Ausgleiche
    Kompensationen = Ausgleiche
    Leistungslohn = Leistungen
    Leistungsdaten = Leistungen
    Lohnartenzuweisungen = Lohnbestandteile
End Enum

Public Enum AbrechnungsmodellFaktorquellen
    Fix
    Stundenlohn
    BetragNachBerechnung
    Periodenfaktoren
    Funktionalerwert
    MitarbeiterWert
    Konstant = Fix
    Festwert = Fix
    Endkalkulation = BetragNachBerechnung
End Enum

Public Enum AnredeEnum
    Keine
    Herr
    Frau
    nicht_definiert = Keine
End Enum

Public Enum AnsprechpartnerKontaktStatusInternals
    InZukunft
    Aktuell
    NichtAktuell
    Archiv
End Enum

Public Enum AnsprechpartnerStatus
    Aktiv
    NichtAktiv
End Enum

Public Enum AnsprechpartnerStatusInternals
    InZukunft
    Aktuell
    Ruhend
    Archiv
End Enum

Public Enum AufgabenStatusInternals
    InVorbereitung = 0
    Wartend = 10
    InArbeit = 20
    FertigFuerTest = 35
    Fertig = 30
    Archiv = 40
    Einhängen
    Neu
    Aktiv
    Planed
    Standby
    Geparkt
    Gestoppt
    OffeneAufgabe
    Informative
    Erledigt
    Abgeschlossen
    Done
    Completed
    Abgebrochen
    Aborted
    Cancelled
    Verworfen
    Archiviert = Archiv
End Enum

Public Enum AusschreibungenStatusInternals
    InVorbereitung
    Wartend
    Aktuell
    Besetzt
    Archiv
End Enum

Public Enum Auswertungsberücksichtigungen
    Berücksichtigen
    NichtBerücksichtigen
End Enum

''' <summary>
''' AfterIntervalAndAfterTime is the combination of the two single methods.
''' </summary>
<Flags>
Public Enum AutoLogoutMethods
    AfterInterval = 1
    AfterTime = 2
    AfterIntervalAndAfterTime = 3
End Enum

Public Enum BackgroundTypes
    Color
    Gradient
    Image
End Enum

Public Enum Beschäftigungsstatus
    Alle
    Keine
    OhneBeschäftigung = 3
    MitBeschäftigung = 2
    ZurProbe = 4
    Ruhend
    InBewerbung
    Archiv
    Inaktiv
    Aktiv = MitBeschäftigung
    Probezeit = ZurProbe
    NichtSpezifiziert = Keine
End Enum

Public Enum BesondereTageStatusInternals
    InVorbereitung
    Aktuell
    Archiv
End Enum

Public Enum Betriebssysteme
    WindowsXP
    Windows7
    Windows8
    Windows81
    Windows10
    WindowsServer2008
    WindowsServer2008R2
    WindowsServer2012
End Enum

Public Enum BewerbungenStatusInternals
    Eingang
    InErfassung
    InBewerbung
    InBewerbungEingeladen
    InBewerbungEinstellungsgesprächDurchgeführt
    InBewerbungAblehnen
    BeendetWiedervorlage
    BeendetAbgelehnt
    BeendetAngenommen
    BeendetHatAbgesagt
    Archiv
End Enum

Public Enum BewerbungsterminStatusInternals
    Unbestätigt
    Bestätigt
    Abgesagt
    Fertig
End Enum

Public Enum BuchungsTypen
    Einnahme
    Ausgabe
    Fiktiv
End Enum

Public Enum BundeslandEnum
    Kein
    BB
    BE
    BW
    BY
    HB
    HE
    HH
    MV
    ND
    NW
    RP
    SH
    SL
    SN
    ST
    TH
End Enum

Public Enum CalendarSizes
    Small
    Middle
    Big
End Enum

Public Enum ClosedDayLevel
    Leiter
    Alle
End Enum

Public Enum Confession
    Keine
    EV
    RK
    AK
    LT
    FR
    FA
    FB
    FM
    FG
    FS
    IB
    IL
    [IS]
    IW
    JD
    RF
    UN
    JH
    IH
    Kammerbeitrag
    NoConfession = Keine
End Enum

Public Enum DienstplanMitarbeiter
    AktuelleEinsaetze
    Einsetzbarkeiten
    Stammzuordnung
End Enum

Public Enum DokumentartWichtigFür
    Allgemein
    Bewerbung
    Eintritt
    Planung
    Einsatz
    Erfassung
    Abrechnung
    Austritt
End Enum

Public Enum DokumentartWichtigkeit
    Keine
    Niedrig
    Normal
    Mittel
    Hoch
End Enum

Public Enum EArbeitsplatzTätigkeitsbestimmung
    AusPlandaten
    WieDP4
    WieDP4inklWochentagsfilter
    WieDP5
    AusStamm
End Enum

''' <summary>
''' 2 rounds to the planned end (FST_Stempelmodelle).
''' </summary>
Public Enum EBisZeitenRunden
    Keine
    Runden
    BisAufPlanWennLänger
    EnumBisZeitenRundenNie = Keine
    EnumBisZeitenRundenAufIntervall = Runden
    EnumBisZeitenRundenAufgeplanteZeiten = BisAufPlanWennLänger
    Abgestempelt = Keine
    MitAufrundung = Runden
    MitAufrundungOrPlanbeginn = BisAufPlanWennLänger
End Enum

Public Enum EPausenRunden
    Keine
    Runden
    EnumPausenRundenNie = Keine
    EnumPausenRundenAufIntervall = Runden
End Enum

''' <summary>
''' The stored number picks the break source: 009's FST_Stempelmodelle and 013's
''' StampmodelsCalculator
''' read the same values under their own names. Alle to Übersteuerpausen are the break sources of a
''' single worktime.
''' </summary>
Public Enum EPausenberücksichtigung
    Keine
    PlanPausen
    StempelPausenGerundet
    StempelPausenWennGrößerPlanpausen
    Arbeitsabhängig
    StempelpausenWennGrößerArbeitsabhängig
    Manuell
    StempelPausen
    Alle
    Pausen
    Zeiten
    Übersteuern
    Übersteuerpausen
    EnumPausenberücksichtigungUngültig = Keine
    EnumPausenberücksichtigungPlanPause = PlanPausen
    EnumPausenberücksichtigungGestempelt = StempelPausenGerundet
    EnumPausenberücksichtigungGestempeltOderPlan = StempelPausenWennGrößerPlanpausen
    EnumPausenberücksichtigungArbeitsabhängigePausenstaffel = Arbeitsabhängig
    EnumPausenberücksichtigungGestempeltOderArbeitsabhängigePausenstaffel = StempelpausenWennGrößerArbeitsabhängig
    EnumPausenberücksichtigungManuell = Manuell
    EnumPausenberücksichtigungGestempelteZeiten = StempelPausen
    Gerundet = PlanPausen
    Abgestempelt = StempelPausenGerundet
    MaxVonGerundetZuAbgestempelt = StempelPausenWennGrößerPlanpausen
    Arbeitszeitabhängig = Arbeitsabhängig
    MaxVonAbgestempeltZuArbeitszeitabhängig = StempelpausenWennGrößerArbeitsabhängig
    AbgestempelteArbeitszeit = StempelPausen
End Enum

''' <summary>
''' 2 rounds to the planned start (FST_Stempelmodelle).
''' </summary>
Public Enum EVonZeitenRunden
    Keine
    Runden
    VonAufPlanWennVorher
    EnumVonZeitenRundenNie = Keine
    EnumVonZeitenRundenAufIntervall = Runden
    EnumVonZeitenRundenAufgeplanteZeiten = VonAufPlanWennVorher
    Abgestempelt = Keine
    MitAbrundung = Runden
    MitAbrundungOrPlanbeginn = VonAufPlanWennVorher
End Enum

''' <summary>
''' A bit combination: EnumNames lists one label per contained member, in value order, where
''' Planzeile comes before Unterbeschäftigung.
''' </summary>
<Flags>
Public Enum EinsetzbarkeitTyp
    Planzeile = 1
    Unterbeschäftigung = 2
    AzubiAbteilungsplan = 4
    EinarbeitungProbe = 8
    EinsetzbarkeitFähigkeit = 16
End Enum

Public Enum EventStatus
    Angefragt
    InVorbereitung
    Bestaetigt
    Vorlaeufig
    OK
    OKVeroeffentlicht
    Beendet
End Enum

Public Enum EventStatusInternals
    Angefragt
    InVorbereitung
    Vorbereitet
    Beendet
    Gestoppt
End Enum

Public Enum FamilienBenachrichtigungslevel
    Keine
    Unfall
    Verletzung
End Enum

Public Enum FamilienmitgliedStatusInternals
    Erfasst
    InPruefung
    Aktuell
    NichtAktuell
    Archiv
End Enum

Public Enum FeedStatusInternals
    InVorbereitung
    Aktuell
    Alt
End Enum

Public Enum FehlgrundTyp
    Urlaub
    Krank
    Feiertagsausgleich
    Fortbildung
    Schule
    Sonstiges
    unbezahlterUrlaub
    Arztbesuch
    Anwesenheit
    Arbeitslosigkeit
    ArbeitsunfAenderung
    Krankheit = Krank
    Krankenstand = Krank
    Sonstige = Sonstiges
    sonstigeAbsenz = Sonstiges
End Enum

Public Enum Fernzugriffstypen
    TeamViewer
    RDP
End Enum

Public Enum FragenStatusInternals
    Offen
    Beantwortet
End Enum

Public Enum GeldkontoAbschlussTypen
    Keiner
End Enum

Public Enum GeldkontoEndbestandTypen
    Keiner
End Enum

Public Enum GeldkontoKassensturzTypen
    Keiner
End Enum

''' <summary>
''' Männlich is 1, the default that the employee screens fall back to.
''' </summary>
Public Enum Geschlecht
    Männlich = 1
    Weiblich = 2
    m = Männlich
    f = Weiblich
End Enum

''' <summary>
''' Same numbers as TypTypen where the names agree; the others follow from 100.
''' </summary>
Public Enum GruppeTypen
    Ressourcen = 0
    Termine = 1
    Aufgaben = 2
    Fragebögen = 3
    Fragen = 4
    Projekte = 5
    Tasks = 6
    Berufe = 7
    Stellen = 8
    TaskAction = 9
    TaskTag = 10
    Beschreibungen = 11
    Ausschreibungen = 12
    Lebensläufe = 13
    Anhang = 14
    Tagesberichte = 100
    Buchungskonten
    GeldkontoMetadaten
    Konto
    FoodAdnLeistungsarten
    Klienten
    Absenzart
    Stellenbeschreibung
    Bewerbungsart
    FoodWochenplanung
    GeforderteBewerbungsunterlagen
    FoodKostenträger
    Beschwerden
    BewerberKapazitäten
    BewerberFührerausweisen
    InfoCenterKategorien
    PendenzenTypen
    PendenzenGruppen
    Währungen
    Bankstammdaten
    BankAuszahlungsarten
    Kostenstellen
    NationalitätC
    DatenGrundlagenTemplates
    FoodEssensposition
    Aufenthaltsart
    DokumentenmanagementBereiche
    DokumentenmanagementArten
    ÜbersetzungsassistentFremdwörter
    Arbeitsplätze
    Arbeitsbereiche
    AllgemeineStrukturen
    Abteilungen
    Sektoren
    DOSSEXPORT_KategorienKundenart
    EigeneFirmen
    Deckungsarten
    Korrespondenzarten
    BenutzerAktionen
    GültigkeitsTypen
    ÖsterreicherischeBundesländer
    Telefonnummerarten
    E_MailAdressenarten
    SteuerArten
    SVArten
    Konfessionen
    BeitragsgruppeAHV
    Personalnummernkreise
    Dokumente
    Events
    Mail
    Meeting
    Kundenbetrieb
    Chapters
    Project
    Activity
    Issue
    Knowledge
    Sales
    Presales
    Sprint
End Enum

''' <summary>
''' Same numbers as TypTypen where the names agree; the others follow from 100.
''' </summary>
Public Enum KategorieTypen
    Ressourcen = 0
    Termine = 1
    Aufgaben = 2
    Fragebögen = 3
    Fragen = 4
    Projekte = 5
    Tasks = 6
    Berufe = 7
    Stellen = 8
    TaskAction = 9
    TaskTag = 10
    Beschreibungen = 11
    Ausschreibungen = 12
    Lebensläufe = 13
    Anhang = 14
    Geldkonten = 17
    Treelisten = 50
    Taets = 100
    Konto
    FoodLeistungsarten
    Klienten
    AbsenzArt
    Stellenbeschreibung
    Bewerbungsart
    FoodWochenplanung
    GeforderteBewerbungsunterlagen
    FoodKostenträger
    Beschwerden
    BewerberKapazitäten
    BewerberFührerausweisen
    InfoCenterKategorien
    PendenzenTypen
    PendenzenGruppen
    Währungen
    Bankstammdaten
    BankAuszahlungsarten
    Kostenstellen
    NationalitätC
    Templates
    FoodEssensposition
    Aufenthaltsart
    Dokumentenbereiche
    Dokumentenarten
    Fremdwörter
    Arbeitsplatz
    Arbeitsbereich
    AllgemeineStrukturen
    Abteilungen
    Sektoren
    Kundenart
    Eigenfirmen
    Deckungsart
    Korrespondenzart
    BenutzerAktionen
    GültigkeitsTypen
    ÖsterreicherischeBundesländer
    Telefonnummerarten
    E_MailAdressenarten
    SteuerArten
    SVArten
    Konfessionen
    BeitragsgruppeAHV
    Personalnummernkreise
    Dokumente
    Events
    Mail
    Meeting
    Kundenbetrieb
    Chapters
    Treelisteneinträge
    TasksVersionInfoCategories
    EventFunktionen
    Teilnehmernummer
    Project
    Activity
    Issue
    Sales
    Campaign
    Presales
    Sprint
End Enum

Public Enum KontaktTypen
    FestPrivat
    FestGeschäftlich
    MobilPrivat
    MobilGeschäftlich
    Mobil
    Fax
    Mail = 10
    SMSPlan = 6
    MailPlan = 11
    FacebookPosten = 12
    GooglePosten
    Telefon
    Sonstige
End Enum

Public Enum KontaktwegeEnum
    Telefon
    Email
    Schriftlich
End Enum

Public Enum KontoTageslosungen
    NichtInLosung
    InLosung
End Enum

Public Enum KundenStatusInternals
    ErfasstInteressent = 0
    VerkaufPruefung = 10
    Aktuell = 20
    NichtAktuell = 30
    Archiv = 40
End Enum

Public Enum KundenVIPLevel
    Niedrig
    Normal
    Hoch
    Premium
End Enum

Public Enum KundenpartnerStatusInternals
    Erfasst
    Verkauf
    Aktuell
    NichtAktuell
    Archiv
End Enum

''' <summary>
''' Same numbers as TaskPrioritäten.
''' </summary>
Public Enum KundenprojektPrioritäten
    Keine = -1
    Niedrig
    Mittel
    Hoch
    SehrHoch
    Akut
End Enum

Public Enum KundenprojektStatusInternals
    InVorbereitung
    Wartend
    Aktuell
    Erledigt
    Archiv
End Enum

Public Enum Kundentypen
    Kunde
    Lieferant
    Partner
End Enum

Public Enum LebenslaufMarkierung
    Markierung1
End Enum

Public Enum LebenslaufOrganisationstyp
    Schule
    AusbildungLehre
    Beruf
    Hochschule
End Enum

Public Enum LebenslaufStationstyp
    Haupt
    Neben
End Enum

Public Enum LebenslaufStatusEnum
    Erfaßt
    Klären
    Geprüft
End Enum

Public Enum LoginCodeArt
    Manuell
    AutoKommtGeht
    AutoPausenAnfangEnde
End Enum

Public Enum LoginCodeDienstgang
    Aus
    AnfangEnde
End Enum

Public Enum LoginCodeGültigkeitsbereiche
    Stempeluhr
    Webseite = 2
    Zeiten = 1
    Team = 3
End Enum

Public Enum LoginCodeTauschen
    Aus
    NurFreigeben
    NurAnnehemenMitKlären
    FreigebenAnnehemenMitKlären
    EinsätzeÜbernehmen
    EinsätzeAndererTauschen
End Enum

''' <summary>
''' Empty (-1) means that no country is given.
''' </summary>
Public Enum Ländercodes
    Empty = -1
    Germany
    Austria
    Belgium
    Bulgaria
    Cyprus
    CzechRepublic
    Denmark
    Estonia
    Finland
    France
    GreatBritain
    Greece
    Hungary
    Iceland
    Ireland
    Italy
    Latvia
    Liechtenstein
    Lithuania
    Luxembourg
    Malta
    Netherlands
    Norway
    Poland
    Portugal
    Romania
    Slovakia
    Slovenia
    Spain
    Sweden
    AAA
    Zzz
    Keines_Angegeben = Empty
End Enum

Public Enum MitarbeiterKategorie
    OhneBeschäftigung
    FestTeilzeit
    Aushilfe
    Kurzfristiger
    Azubi
    Praktikant
    Student
    Schüler
    Leiter
    Manager
    Freelancer
    Leiharbeiter
End Enum

Public Enum MitarbeiterSollzeitenAusnahmeEnum
    TageStundenInSollzeitenErsetzen
    TageStundenVonSollzeitenVermindern
End Enum

Public Enum MitarbeiterTyp
    Intern
    ExternFreelancer
    ExternLeiharbeiter
    ExternFreelanzerKeinePrüfung
    ExternLeiharbeiterKeinePrüfung
    Freelancer = ExternFreelancer
    Leiharbeiter = ExternLeiharbeiter
    Freelancer_keinePrüfung = ExternFreelanzerKeinePrüfung
    Leiharbeiter_keinePrüfung = ExternLeiharbeiterKeinePrüfung
End Enum

Public Enum NachrichtenLinkTyp
    kein
    FileLink
End Enum

Public Enum NachrichtenNotify
    NormaleAnzeige
    nichtHinweisen
    AnzeigeAuchAutoStamp
End Enum

Public Enum NachrichtenWichtigkeit
    Normal
    Niedrig
    Hoch
End Enum

Public Enum NotificationLevel
    NoNotification
    Low
    Normal
    High
    VeryHigh
    Erinnerung
    [Private]
    [Public]
    None = NoNotification
    Hoch = High
End Enum

Public Enum NotizBearbeitbarDurch
    Jeder
    NurIch
End Enum
''' <summary>
''' AufgabenStatus carries the number of StatuswerteTypen.Task, the status type of tasks.
''' </summary>
Public Enum SystemStatusTypen
    AufgabenStatus = StatuswerteTypen.Task
End Enum

''' <summary>
''' The booking kinds of a time row; the two bookings are the correction requests' kinds, stored with
''' the numbers of Models' CorrectionRequestType.
''' </summary>
Public Enum ADREinsatztyp
    Undefiniert
    AdministrativeBuchung = 21
    UrlaubsAbgeltungBuchung = 22
End Enum

Public Enum AbrechnungslaufStatuswerte
    InArbeit
    Berechnen
    Abgeschlossen
    Exportiert
End Enum

Public Enum AbrechnungsmodellWerteTypen
    Zeiten
    Stunden
    Tage
    Geld
    Ueberstunden
    Urlaub
    UnbezahlterUrlaub
    Maandau
    Anzahl
    Häufigkeit
    Spesen
    Fehlzeiten
    SollStunden
    Saldo
    Wegzeiten
    VermittlerProvision
    Vorschuss
    Fixum
    EinfacherWert
    Summe
    Durchschnitt
    Funktion
    Zähler
    UTageAbwesenheit
    Fahrtwege_Summe
    Beträge_Summe
    Fehltage_Abrechnungszeitraum
    Leistungswerte_Summe
    Provisionen_Summe
    Stunden_Summe
    Vorschüsse_Summe
    Zuschüsse_Summe
End Enum

Public Enum AdressLinkTypen
    Keiner
    Person
    MitarbeiterTagesAdresse
    Kunde
    KundenAdresse
    Termin
    Location_
    Zugewiesen = Person
    Mitarbeiter = Person
    Privatadresse = Person
End Enum

Public Enum AnhangLinkTypen
    Beschäftigungen
    KundeProjekt
    Organisationseinheit
    Kundendatenblatt
    [Event]
    Termin
    Meeting
    Mitarbeiter = Beschäftigungen
End Enum

Public Enum AutoPräsenzTyp
    Erreichbar
    NichtErreichbar
End Enum

Public Enum BasisordnerFunktionen
    defaultBasisordner
    Vorlagen
    Word_Excel_Vorlagen
    SmartDocx
    Bewerber
    Kunden
    Personalakte
End Enum

Public Enum BuchungLinkTypen
    [Event]
    Project
    Team
    Veranstaltung = [Event]
End Enum

Public Enum DienstfahrtInKalenderAnzeigen
    NichtAnzeigen = 1
    Anzeigen = 0
End Enum

Public Enum DienstfahrtLinkTypen
    Meeting
End Enum

Public Enum DienstfahrtTeilnehmerStatus
    Keiner
End Enum

Public Enum DienstfahrtenAbrechnungstypen
    Keiner
End Enum

Public Enum Dokumenttypen
    None
End Enum

Public Enum EinsatzAngebotPostTypen
    Request
    Info
    Ok
    Zusage
    Angenommen
    Abgelehnt
End Enum

Public Enum EinsatzübernahmeStatus
    Anfrage
End Enum

Public Enum EinstellungenLinkTypen
    Benutzer = 20
End Enum

Public Enum EmpfängerLinkTypen
    Feed
    Gruppenbeschäftigung = Feed
End Enum

Public Enum EmpfängerTypen
    Employee
    Team
    Collegentreffen = Team
    Mitarbeiter = Employee
    Group = Employee
End Enum

Public Enum ErinnerungenLinkTypen
    Aufgabe
End Enum

Public Enum EventTeilnehmerTyp
    Mitarbeiter
    Kunde
    BrancheKontakt
    Fremdanteil
    FamilyMember
    Fremd = Fremdanteil
    Familie = FamilyMember
End Enum

Public Enum FeedAntwortenSichtbarkeiten
    Alle
End Enum

Public Enum FehlzeitenStatus
    Angefragt = 0
    InBearbeitung = 2
    Genehmigt = 99
    Abgelehnt = 1
    Storniert = -1
    Alle = 5
    Requested = Angefragt
    Approved = Genehmigt
    Declined = Abgelehnt
End Enum

''' <summary>
''' The members of the FilterTimeSpans nested in 010's TimeRangeBoundViewModelBase, with the same
''' numbers.
''' </summary>
Public Enum FilterTimeSpans
    Week
    Month
    Year
    None
End Enum

''' <summary>
''' The members of the FilterTimeSpanActualities nested in 010's TimeRangeBoundViewModelBase, with
''' the same numbers.
''' </summary>
Public Enum FilterTimeSpanActualities
    PreviousToLast
    Last
    Current
    [Next]
    Selected
    None
    LastYet
    PreLast = PreviousToLast
    PreviousPrevious = PreviousToLast
    Previous = Last
    Actual = Current
End Enum

Public Enum KontaktLinkTypen
    Mitarbeiter
    Person = Mitarbeiter
    Mitarbeiterkontakt = Mitarbeiter
End Enum

''' <summary>
''' The objects a history entry (Historieneinträge.LinkTyp) belongs to. In a module, so that
''' Models.Feeds.LinkTypes keeps its unqualified name where both namespaces are imported.
''' </summary>
Public Module HistoryLinks
    Public Enum LinkTypes
        Aufgabe
    End Enum
End Module

Public Enum Kostenstellenquellen
    Keine
    Mitarbeiterstamm
    Einsatz
    Zuordnungen
    Zeitdatensatz
End Enum

Public Enum Kostenträgerquellen
    Keine
    Stammfirma
    Stammbetrieb
    Einsatzfirma
    Einsatzbetrieb
    Firma
    Sparte
    Zeitdatensatz
    ZeitdatensatzGeschäftsfall
    Einsatz
    Einsatzgeschäftsfall
End Enum

Public Enum Kundenprojektfunktionen
    Verantwortlicher
    Bearbeiter
    Assistent
    Beobachter
End Enum

Public Enum MailLinkTypen
    NotSet
    Employee
    Customer
    CustomerProject
    Contact
    Meeting
    Kundenpartner
    None = NotSet
    Mitarbeiter = Employee
    Kunde = Customer
    KundenProjekt = CustomerProject
    Ansprechpartner = Contact
End Enum

Public Enum MehrarbeitsVergleiche
    Monatsstunden
End Enum

Public Enum Mitarbeiterrechte
    Arbeitszeiten_einsehen
    Arbeitszeiten_stempeln
    Aufgaben_einsehen
    Aufgaben_bearbeiten
    Fehlzeiten_einsehen
    Fehlzeiten_beantragen
    Meetings_einsehen
    Meetings_zuAbsagen
    Mitarbeiterdaten_einsehen
    Mitarbeiterdaten_bearbeiten
    Nachrichten_einsehen
    Pläne_einsehen
    Tagesplan_einsehen
    Wünsche_eintragen
    Wünsche_einsehen
    Zeitkonto_einsehen
End Enum

Public Enum MitarbeiterrechteTypen
    TeamOnline
    Teamdesk
    myConga
    TeamdeskRechte
End Enum

Public Enum NotificationLinkTyp
    Task
    Meeting
    Feed
    ReservationBook
End Enum

Public Enum NotizAnzeigenIn
    Normal
    MyDay
End Enum

Public Enum NotizStatus
    Aktuell
    Archiviert
    NichtErledigt
End Enum

Public Enum SimpleListTyp
    TaskChecklists
End Enum

''' <summary>
''' List carries the number of TreeListTyp.SimpleList.
''' </summary>
Public Enum TreeTyp
    List = TreeListTyp.SimpleList
End Enum

''' <summary>
''' Aufgabe carries the number of TaskArten.Task.
''' </summary>
Public Enum TaskTypes
    Aufgabe = TaskArten.Task
End Enum
''' <summary>
''' 013 names the three filters after the date they read: Buchungsdatum, EinsatzStartdatum
''' (ErfasstVon) and Stempeldatum (GerundetVon).
''' </summary>
Public Enum DateFilterTyp
    Erfassungsdatum
    Erfassungszeitraum
    Zeiterfassungszeitraum
    Buchungsdatum = Erfassungsdatum
    EinsatzStartdatum = Erfassungszeitraum
    Stempeldatum = Zeiterfassungszeitraum
End Enum

Public Enum DateAssignmentTyp
    Öffnungstag
    Vonzeit
End Enum

Public Enum GoalPlannedEffortInterval
    Hour
    Day
    Week
End Enum

''' <summary>
''' Same numbers as UserStoryPriority; Largest is the lowest priority, shown as "Niedrig".
''' </summary>
Public Enum GoalPriority
    Largest = 0
    Normal
    Hoch
    SehrHoch
    Akut
End Enum

''' <summary>
''' Same numbers as UserStoryPriority; Largest is the lowest priority, shown as "Niedrig".
''' </summary>
Public Enum ChapterPriority
    Largest = 0
    Normal
    Hoch
    SehrHoch
    Akut
End Enum

''' <summary>
''' Same numbers as UserStoryMarker.
''' </summary>
Public Enum ChapterMarker
    Keiner
    RoteFahne
    BlaueFahne
    GruneFahne
End Enum

Public Enum MailStatus
    Aktuell
    Archiv
End Enum

Public Enum MailDirections
    Incomings
    Outgoings
    Outgoing = Outgoings
End Enum

Public Enum MailInboxSystems
    POP
    IMAP
End Enum

Public Enum MailOutboxSystems
    SMTP
End Enum

Public Enum MailMarker
    None
    Important
End Enum
Public Enum BasefolderStoreType
    LocalFileSytem
End Enum

Public Enum EmployeeWeekplanPlanReportTemplate
    Einfach
    Komplett
End Enum

''' <summary>
''' No caller names a member: the stored number passes through unchanged.
''' </summary>
Public Enum Einstellungstypen
    Keine = 0
End Enum

''' <summary>
''' No caller names a member: the stored number (Kunden's Adresstyp) passes through unchanged.
''' </summary>
Public Enum KundenAdresstypen
    Keine = 0
End Enum

''' <summary>
''' No caller names a member: the stored number (Lesevermerke's Anzeigestatus) passes through
''' unchanged.
''' </summary>
Public Enum LesevermerkAnzeigestatus
    Keine = 0
End Enum

''' <summary>
''' The task edit screen marks a task read as Aufgabe; other stored numbers pass through unchanged.
''' </summary>
Public Enum LesevermerkLinkTypen
    Keine = 0
    Aufgabe
End Enum

''' <summary>
''' No caller names a member: the stored number (ADR_Beschäftigungen's Erfassungsstatus) passes
''' through unchanged.
''' </summary>
Public Enum ErfassungsstatusEnum
    Keine = 0
End Enum

''' <summary>
''' No caller names a member.
''' </summary>
Public Enum MailSources
    Keine = 0
End Enum
''' <summary>
''' How a notification was shown (NotificationsProtokolle's Hinweistyp): the delivery kinds that
''' NotificationLevel's labels name, with its numbers.
''' </summary>
Public Enum NotificationType
    NoNotification = NotificationLevel.NoNotification
    Low = NotificationLevel.Low
    Normal = NotificationLevel.Normal
    High = NotificationLevel.High
    VeryHigh = NotificationLevel.VeryHigh
End Enum

''' <summary>
''' No caller names a member: the stored number passes through unchanged.
''' </summary>
Public Enum EKachelAnimation
    Keine = 0
End Enum

''' <summary>
''' No caller names a member: the stored number passes through unchanged.
''' </summary>
Public Enum EKachelLinkTyp
    Keine = 0
End Enum

''' <summary>
''' No caller names a member: the stored number passes through unchanged.
''' </summary>
Public Enum Benutzerrollen
    Keine = 0
End Enum
