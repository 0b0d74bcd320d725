''' <summary>
''' Typ des gelinkten Objekts (0=Termin, 1=Betrieb)
''' </summary>
Public Enum NotizenLinkTypen As Integer
	Termin = 0
	Betrieb = 1
	Task = 2
	Sprint = 3
	Öffnungstag = 4
	Buchung = 5
	Buchungstag = 6
	''' <summary>
	''' Probezeit
	''' </summary>
	Probezeit = 10
	''' <summary>
	''' Event
	''' </summary>
	[Event] = 18
	''' <summary>
	''' Feed
	''' </summary>
	Feed = 19
	''' <summary>
	''' Kunde
	''' </summary>
	Kunde = 20
	''' <summary>
	''' Vorgangsartikel
	''' </summary>
	Vorgangsartikel = 21
	Vorgang = 22
	Vertrag = 23
	Raumreservierung = 40
	Bewerbung = 50
	Mail = 60
	Kundenprojekt = 61
	Team = 62
	''' <summary>
	''' -1 means no link. A field left at its default 0 reads as Termin, not Keine.
	''' </summary>
	Keine = -1
	Beschäftigung = 63
	None = Keine
	Customer = Kunde
	CustomerProject = Kundenprojekt
	Employment = Beschäftigung
	Aufgaben = Task
	Meeting = Termin
End Enum

Public Enum NotwendigeUnterlageStatus As Integer
	NichtGesetzt = 0
	Angefragt = 11
	Angemahnt = 12
	Erhalten = 21
	Abgelehnt = 22
	OK = 91
End Enum

Public Enum ObjectScoreLinkTyp As Integer
	Goal = 0
	Chapter = 1
	UserStory = 2
	Task = 3
	Ziel = Goal
	Kapitel = Chapter
End Enum

''' <summary>
''' <para>Mögliche Operatoren bei der Erstellung von Formeln für die Berechnung von SystemInfo-Abfragen.</para>
''' </summary>
Public Enum OperatorEnum As Integer
	Kleiner = 0
	KleinerGleich = 1
	Gleich = 2
	GrößerGleich = 3
	Größer = 4
End Enum

''' <summary>
''' Typ des gelinkten Objekts (0=Beschäftigte)
''' </summary>
Public Enum OptionLinkTyp As Integer
	Benutzer = 0
End Enum

Public Enum ParticipantObjectTyp
	Roadmap = 0
	Goals = 1
	UserStory = 2
End Enum

Public Enum ParticipantRole
	Spectator = 0
	Assistent = 1
	Participant = 2
	Editor = 3
	Leader = 4
	Owner = 5
	Beobachter = Spectator
	Teilnehmer = Participant
	Bearbeiter = Editor
	Leiter = Leader
	Besitzer = Owner
End Enum

Public Enum ParticipantType
	Employment = 0
	Team = 1
End Enum

''' <summary>
''' The underlying type is Byte, so members must lie between 0 and 255 and no negative "none"
''' value is possible.
''' </summary>
Public Enum Pausentypen As Byte
	NormalePause = 0
	Raucherpause = 1
End Enum

''' <summary>Typ des gelinkten Objekts</summary>
Public Enum PinLinkTyp As Integer
	Mitarbeiter = 0
	Meeting = 1
	Aufgabe = 2
	[Event] = 3
	Kunde = 4
	KundenProjekt = 5
	Post = 6
	Feed = 7
End Enum

Public Enum PinStandardAktion As Integer
	StandardFenster = 0
End Enum

''' <summary>Hiermit kann bestimmt werden, welche Objekte auf der Wand ausgeklappt werden. Zur Zeit wird nur das Ausklappen von Mitarbeitern unterstützt.</summary>
''' <remarks>Es wird nur der Mitarbeiter photografisch ausgeklappt</remarks>
Public Enum PinToTyp As Integer
	Mitarbeiter = 0
	Team = 1
	Projekt = 2
	Abteilung = 3
	Betrieb = 4
	Eventteilnehmer = 5
	Eigenschaft = 6
End Enum

''' <summary>
''' Signalisiert den Typ des Einsatzes
''' </summary>
Public Enum PlanEinsatztyp
	Planeinsatz = 0
	Dienstgang = 1
	AusserhausFortbildung = 2
End Enum

Public Enum PlanFreierEinsatzStatus
	KeinFreierEinsatz = 0
	FreierEinsatzUnbesetzt = 10
	FreierEinsatzBesetzt = 20
End Enum

Public Enum PlanMitarbeiterstatus As Integer
	KeineBestätigungNotwendig = 0
	UnterVorbehaltUnbestätigt = 10
	UnterVorbehaltBestätigt = 20
	UnterVorbehaltAbgelehnt = 30
End Enum

''' <summary>
''' Einsatzstapel and Bedarfsvorlage share the value 3, so a stored 3 cannot tell the two apart.
''' ToString and Enum.GetName may return either name, so compare by value and never round-trip
''' this enum through its name.
''' </summary>
Public Enum PlanQuelle As Integer
	''' <summary>
	'''Durch Benutzeraktion erstellter Eintrag
	''' </summary>
	ManuellErstellt = 0
	''' <summary>
	''' Durch den Standardbedarf erzeugter Eintrag
	''' </summary>
	Standardbedarf = 1
	''' <summary>
	''' Über das Kopieren eines oder mehrerer Tage eines Plans und Einfügen an anderer Stelle erstellter Eintrag
	''' </summary>
	Kopiert = 2
	''' <summary>
	''' Durch den Einsatzstapel erzeuger Eintrag
	''' </summary>
	<Obsolete()>
	Einsatzstapel = 3
	''' <summary>
	''' Durch Bedarfsvorlage erzeugter Eintrag
	''' </summary>
	Bedarfsvorlage = 3
	''' <summary>
	''' Durch Event erzeugter Eintrag
	''' </summary>
	[Event] = 4
	Tagesinfo = 5
End Enum

''' <summary>
'''Signalisiert den Status des Plans und die damit verbundenen Änderungsrechte.
'''Der Plan darf nur in einem Status bearbeitet werden und nur in gewissen Fällen in den nächst höheren (nicht veröffentlicht können höher gesetzt werden)
''' </summary>
Public Enum PlanStatus
	Vorschlag = 0
	InPlanung = 10
	GeplantInPrüfung = 20
	GeplantGeprüftLeitung = 21
	GeplantGeprüftBetriebsrat = 22
	''' <summary>
	''' At 29, this sits just below Veröffentlicht, so a check such as status &gt;=
	''' Veröffentlicht leaves out plans still waiting for employee confirmation.
	''' </summary>
	VeröffentlichtBrauchtMitarbeiterbestätigung = 29
	Veröffentlicht = 30
	Genehmigt = 31
	Available = 32
End Enum

Public Enum PlanTauschstatus
	NichtInTauschbörse = 0
	ZumTauschFreigegeben = 10
	Getauscht = 20
End Enum

''' <summary>
''' Signalisiert, welches Planzahlintervall gewählt wurde
''' </summary>
Public Enum PlanzahlIntervalle
	Tag = 0
	Monat = 10
	Quartal = 20
	Jahr = 30
End Enum

''' <summary>
''' Typ des Empfängers
''' </summary>
Public Enum PostEmpfängerTyp
	Keiner = 0
	Beschäftigung = 1
	Task = 2
End Enum

''' <summary>
''' Enum der verschiedenen Posttypen
''' </summary>
Public Enum PostTypen
	''' <summary>
	''' Values start at 100, so a default 0 is not a post type.
	''' </summary>
	EinsatzAngebot = 100
	EinsatzAngebotAnfrage = 101
	EinsatzAngebotAnwort = 102
	EinsatzAngebotKonversation = 103
	EinsatzAngebotZusage = 104
	EinsatzAngebotAbsage = 105
	EinsatzAngebotInPrüfung = 106
End Enum

''' <summary>
''' Mögliche Werte bei der Erstellung von Formeln für die Berechnung von Druckstilen
''' </summary>
Public Enum PrintStyleBottomTypen
	Keiner = 0
End Enum

''' <summary>
''' Mögliche Werte bei der Erstellung von Formeln für die Berechnung von Druckstilen
''' </summary>
Public Enum PrintStyleTopTypen
	Keiner = 0
End Enum

''' <summary>
''' Privatstatus eines Termins
''' </summary>
Public Enum PrivatStatus
	Öffentlich = 0
	Privat = 1
End Enum

''' <summary>
''' Typ des gelinkten Objekts (0=Beschäftigung, 1=Bewerbung,2=lebenslauf, 4 = Dokumente, 5 = Kompetenz)
''' </summary>
Public Enum ProContraLinkTypen
	''' <summary>
	''' Mitarbeiterebene
	''' </summary>
	Beschäftigung = 0
	''' <summary>
	''' Member values are authoritative: Dokument is 3 and Kompetenz is 4.
	''' </summary>
	Bewerbung = 1
	Lebenslaufstation = 2
	Dokument = 3
	''' <summary>
	''' Kompetenz
	''' </summary>
	Kompetenz = 4
End Enum


Public Enum ProgrammIds As Integer
	''' <summary>
	''' unbekannte oder nicht festgelegte ProgrammID
	''' </summary>
	Unknown = -1
	''' <summary>
	''' Das Bewerber-Programm
	''' </summary>
	BewerberAssistent = 20
	''' <summary>
	''' Das Lohn-Programm
	''' </summary>
	LohnManager = 21
	''' <summary>
	''' Das Kassenbuch-Programm
	''' </summary>
	Kassenbuch = 4000
	Dienstplan = 5500
	Aushang = 5501
	''' <summary>
	''' Das Nachrichten-Programm
	''' </summary>
	Nachrichten = 5502
	''' <summary>
	''' Das ZeitenManager-Programm
	''' </summary>
	ZeitenManager = 5503

	''' <summary>
	''' Das ProtelImport-Programm
	''' </summary>
	ProtelImport = 5601

	''' <summary>
	''' Das Matrix-Programm
	''' </summary>
	MatrixImport = 5602

	''' <summary>
	''' Das Rechnungsprogramm
	''' </summary>
	RechnungsManager = 6000

	''' <summary>
	''' Das ReservierungsManager-Programm
	''' </summary>
	ReservierungsManager = 7000

	''' <summary>
	''' Grundprogramm für alle Office-Module
	''' </summary>
	Office = 8000

	''' <summary>
	''' Teamdesk-Programm
	''' </summary>
	Teamdesk = 8001

	''' <summary>
	''' MyConga-Programm
	''' </summary>
	MyConga = 8002

	''' <summary>
	''' HelpDesk-Programm
	''' </summary>
	Helpdesk = 9000
	Aushang_Manager = Aushang
	Bewbw_Assistent = BewerberAssistent
	Dienstplan_Manager = Dienstplan
	Nachrichten_Manager = Nachrichten
	Protel_Importdienst = ProtelImport
	Zeiten_Manager = ZeitenManager
	MatrixImportService = MatrixImport
	Rechnen = RechnungsManager
	Reservierungs_Manager = ReservierungsManager
	Solrotro = 9001
	TeamWork = 9002
	Support = 9003
	SupportService = 9004
End Enum

''' <summary>
''' Berechtigungsstufen für die Rechte auf Projekte
''' </summary>
Public Enum ProjektRechteLesen
	Eigene = 0
	Alle = 1
	Ganzes_Projekt = Alle
	Nur_zugeteilte_Aufträge = Eigene
End Enum

''' <summary>
''' Berechtigungsstufen für die Rechte auf Projekte
''' </summary>
Public Enum ProjektRechteLöschen
	Keine = 0
	SelbstErstellte = 1
	Eigene = 2
	Alle = 3
	Nichts = Keine
	Alles = Alle
	Nur_eigene = Eigene
	Nur_vom_Ersteller = SelbstErstellte
End Enum

''' <summary>
''' Berechtigungsstufen für die Rechte auf Projekte
''' </summary>
<Flags>
Public Enum ProjektRechteSchreiben
	''' <summary>
	''' There is no zero member, so 0 means no write right at all. Rights combine bitwise;
	''' AufgabenErstellen Or EigeneBearbeiten is 3, and all three together are 7.
	''' </summary>
	AufgabenErstellen = 1
	EigeneBearbeiten = 2
	AndereBearbeiten = 4
	NeueAufträgeErstellen = AufgabenErstellen
	FremdeBearbeiten = AndereBearbeiten
End Enum


Public Enum ProjektStatusInternals
	InVorbereitung = 0
	Wartend = 10
	Aktuell = 20
	Erledigt = 30
	Archiv = 40
End Enum

Public Enum PropertyScope As Integer
	Employee = 0
	Employment = 1
	Mitarbeiter = Employee
End Enum

Public Enum PropertyTyp As Integer
	Eigenschaft = 0
	Kompetenz = 1
End Enum

Public Enum PropertyWertTyp As Integer
	Zeichenfolge = 0
	Ganzzahl = 1
	Dezimalzahl2Nachkommastellen = 2
	Datum = 3
	JaNeinHäckchen = 4
	Werteliste = 9
End Enum

Public Enum ProtokollAusgabe
	''' <summary>
	''' Protokoll wird nicht an Ansprechpartner versendet
	''' </summary>
	NichtAnAnsprechpartnerAusgeben = 0
	''' <summary>
	''' Protokoll wird an Ansprechpartner versendet
	''' </summary>
	AnAnsprechpartnerAusgeben = 1
End Enum

Public Enum ProtokollInternExtern
	''' <summary>protokoll extern</summary>
	Extern = 0
	''' <summary>protokoll intern</summary>
	Intern = 1
End Enum

Public Enum ProtokollLinkTypen
	''' <summary>Termin Agendapunkt</summary>
	''' <remarks>Der Agendapunkt ist ein Termin bei dem das Attribut terminart auf 0 steht</remarks>
	TerminAgendaPunkt = 0
	''' <summary>Meeting</summary>
	''' <remarks>Das Meeting ist ein Termin, bei dem das Attribut Termin-Art auf 1 steht</remarks>
	Meeting = 1
	Agendapunkt = TerminAgendaPunkt
	Top = TerminAgendaPunkt
	TerminTop = TerminAgendaPunkt
	ENTRY_TOP = TerminAgendaPunkt
	ENTRY_Meeting = Meeting
	MeetingProtocol = Meeting
	Termin = 2
	Terminal = 3
	ServiceTask = 4
	Failed = 5
End Enum

''' <summary>
''' In welcher Form wurde das Protokoll erstelllt (Beschäftigter, Translator, Fremdteilnehmer, Externer, Gastprüfer)
''' </summary>
Public Enum ProtokollVerfasserTypen
	''' <summary>
	''' "None" is 99 here, not 0 or -1. A default 0 reads as Beschäftigung.
	''' </summary>
	Keine = 99
	''' <summary>
	''' Mitarbeiter
	''' </summary>
	Beschäftigung = 0
	FremdTeilnehmer = 1
	Ansprechpartner = 2
	Mitarbeiter = Beschäftigung
	Kontakt = Ansprechpartner
	nA = Keine
	Bediensteter = 100
	Bearbeiter = 101
	Erstellt = 102
	Genelmigt = 103
End Enum

''' <summary>
''' Diese Konstanten legen die Intervalle beim Serientermin fest (1, 7, 30)
''' </summary>
Public Enum RepeatIntervallTypen
	''' <summary>
	''' There is no zero member, so an unset value (0) names no interval.
	''' </summary>
	Tage = 1
	Wochen = 7
	Monate = 30
	tglich = Tage
	wchentlich = Wochen
	monatlich = Monate
End Enum

''' <summary>
''' Welchen Kategorien gehört ein Report an
''' </summary>
Public Enum ReportCategorys
	''' <summary>
	''' Allgemein is -1 and 0 is unused, so a default 0 names no category.
	''' </summary>
	Allgemein = -1
	Dienstplan = 1
	Arbeitszeiten = 2
	Mitarbeiter = 3
	Stammdaten = 4
	Erfassungsformulare = 5
	BerichteAuswertung = 6
	Abrechungen = 7
	Reservierungen = 8
	Events = 9
	Meetings = 10
	Abrechnungen = Abrechungen
	Berichte___Auswertungen = BerichteAuswertung
	Raumreservierungen = Reservierungen
End Enum

''' <summary>
''' Vorsätzlich aufzulistende Reporte (als Option für die moderne Auswertungsoberfläche)
''' </summary>
Public Enum ReportDayDifference As Integer
	''' <summary>
	''' Vorangehender Tag
	''' </summary>
	PreviousDay = 0
	''' <summary>kein Unterschied zur Zeitgröße des eigentlich aufzulistenden Reports</summary>
	None = 1
	''' <summary>
	''' nächster Tag
	''' </summary>
	NextDay = 2
End Enum

''' <summary>
''' unterstützte reportExportFormate welche als FileFormate dienen und über die meistenteils mittelsArrangement verändert werden
''' </summary>
Public Enum ReportExportFormats As Integer
	''' <summary>Portable Dokument Format</summary>
	PDF = 0
End Enum

Public Enum ReportGroups
	Allgemein = -10
	Wochenpläne = 11
	PersEinsatzplan = 12
	Tagespläne = 13
	ArbeitszeitenMitarbeiter = 21
	Tageseinsätze = 22
	Fehlzeiten = 31
	Zeitkonto = 32
	StammdatenMitarbeiter = 41
	Organisation = 42
	ErfassungStammdaten = 51
	ErfassungFehlzeiten = 52
	Betrieb = 61
	AbrechungsAblaufBezogen = 71
	RaumReservierungen = 81
	EventsCommon = 91
	MeetingsCommon = 101
	Abrechnung = AbrechungsAblaufBezogen
	Arbeitszeiten_Mitarbeiter = ArbeitszeitenMitarbeiter
	Pers__Einsatzplan = PersEinsatzplan
	Stammdaten__Mitarbeiter = StammdatenMitarbeiter
	Reservierung = RaumReservierungen
	Events = EventsCommon
	Meetings = MeetingsCommon
	Stammdaten = 102
	Stammdaten_Datev = 103
	Fehlzeiten_Datev = 104
End Enum

''' <summary>
'''- die FormID als Enum-Wert
'''- diese Konstanten werden von der Berichtsliste zur Anzeige der Kurznamen herangezogen. 
''' </summary>
Public Enum Reports
	MAWochenplanHoch = 111
	MAWochenplanQuer = 112
	ArbplWochenplanHoch = 113
	ArbplWochenplanQuer = 114
	ArbplWochenplanBeta = 115
	PlanzeitenMitarbeiter = 121
	PlanzeitenMitarbeiterWoche = 122
	DienstplanTagAbteilung = 131
	TagesplanBeta = 132
	MitarbeitereinsätzeHoch = 211
	MitarbeitereinsätzeQuer = 212
	MitarbeitereinsätzeSummen = 213
	Monatszeiten = 214
	Stempelzeiten = 215
	TageseinsätzeHoch = 221
	TageseinsätzeQuer = 222
	TageseinsätzeKostenstellensummen = 223
	MitarbeiterfehlzeitenListe = 311
	FehlzeitenSummen = 312
	Jahresfehlzeiten = 313
	JahresfehlzeitenQuer = 314
	MAWunschbuch = 315
	ZeitkontoMitarbeiter = 321
	ZeitkontoSummen = 322
	Mitarbeiterstammblatt = 411
	Telefonliste = 412
	TelefonlisteBild = 413
	Geburtstagsliste = 414
	LoginCodes = 415
	Befreiungsantrag = 416
	MANachrichten = 417
	''' <summary>
	''' Liste der Dokumente die ein Kunde für einen Mitarbeiter zu abzugeben hat
	''' </summary>
	NotwendigeDokumente = 418
	ArbeitsplätzeListe = 421
	TätigkeitenListe = 422
	MitarbeiterErfassungsbogen = 511
	Betriebsstruktur = 512
	''' <summary>
	''' Der Urlaubsantrag des Kunden
	''' </summary>
	Urlaubsantrag = 521
	Betriebstag = 611
	Betriebswoche = 612
	Abrechnung = 701
	MAAufgaben = 801
	Erinnerungen = 802
	PersonalMANachrichten = 803
	Reservations = 811
	EventDetails = 911
	EventAgenda = 912
	EventFunctions = 913
	EventTaskList = 914
	EventTask = 915
	EventLocations = 916
	ArbeitszeitenListe = 9001
	ArbeitszeitenErfassen = 9002
	Notizen = 9003

	EmploymentWebAccessInfo = 20001
	EmploymentsList = 20002

	MeetingDetails = 1001
	MeetingThemeCards = 1002
	MeetingProtocolls = 1003
	TaskDetail = 1101
	TaskList = 1102
	SimpleListItemList = 1103
	TreeList = 1104

	Dokumente = 2000
	Einsatzbestätigung = 2001


	''' <summary>
	''' Ausdruck des Dienstplan-Fensters
	''' </summary>
	PlanWindowTable = 999

	EnterProjectTimesReport = 10001
	Arbeitsplätze = ArbeitsplätzeListe
	Arbt_WochenP = ArbplWochenplanBeta
	Arbt_WochenP_Hoch = ArbplWochenplanHoch
	Arbt_WochenP_Quer = ArbplWochenplanQuer
	Tagesplan_MA = DienstplanTagAbteilung
	Abwesenheitstage = FehlzeitenSummen
	Muster = Jahresfehlzeiten
	MKalender = JahresfehlzeitenQuer
	MitarbeiterAufgaben = MAAufgaben
	Mitarbeiter_Nachrichten = MANachrichten
	MA_WochenP_Hoch = MAWochenplanHoch
	MA_WochenP_Quer = MAWochenplanQuer
	Mitarbeiterwunschbuch = MAWunschbuch
	Mitarbeitereinsätze_Hoch = MitarbeitereinsätzeHoch
	Mitarbeitereinsätze_Quer = MitarbeitereinsätzeQuer
	Mitarbeitereinsätze = MitarbeitereinsätzeSummen
	Erfassung = MitarbeiterErfassungsbogen
	Fehlzeiten_MA = MitarbeiterfehlzeitenListe
	Stammblatt = Mitarbeiterstammblatt
	Mitarbeitertagessummen = Monatszeiten
	Notwendige_Dokumente = NotwendigeDokumente
	MA_PersAufgaben = PersonalMANachrichten
	Plantabelle = PlanWindowTable
	Planzeiten_MA = PlanzeitenMitarbeiter
	Planzeiten_MA_Woche = PlanzeitenMitarbeiterWoche
	Tageseinsätze_Hoch = TageseinsätzeHoch
	Tageseinsätze_Summen = TageseinsätzeKostenstellensummen
	Tageseinsätze_Quer = TageseinsätzeQuer
	Tagesplan = TagesplanBeta
	Telefonliste_Bilder = TelefonlisteBild
	Taetigkeiten = TätigkeitenListe
	Zeitkonto_MA = ZeitkontoMitarbeiter
	Zeitkonto = ZeitkontoSummen
	Reservierung = Reservations
	Event_Details = EventDetails
	Event_Agenda = EventAgenda
	Event_Functions = EventFunctions
	Event_Tasklist = EventTaskList
	Event_SingleTask = EventTask
	Meeting_Details = MeetingDetails
	Meeting_Protokoll = MeetingProtocolls
	Meeting_Themenkarten = MeetingThemeCards
	Locations = EventLocations
	Worktimes_List = ArbeitszeitenListe
	Worktimes_Performance_List = ArbeitszeitenErfassen
	CommonNotes = Notizen
	Employee_WebLoginInfos = EmploymentWebAccessInfo
	Employees_Summary = EmploymentsList
	SimpleListAufgaben = SimpleListItemList
	SimpleTasksDetails = TaskDetail
	SimpleLists = TreeList
	ZeitstempelAnwesenheitsListe = 20003
	MonthWorktimeSummary = 20004
	YearlyMissingsSummary = 20005
	EmploymentOverviewMissingsList = 20006
	BatchBasedSettlement = 20007
	Showcases = 20008
	WeekplanEmployeegroups = 20009
	WeekplanEmployeegroupsEmp = 20010
	WeekplanWorkplacegroups = 20011
	EmployeeGroupApprovals = 20012
	WorkplaceGroupApprovals = 20013
	Businessbook = 20014
	BusinessbookEmp = 20015
	DayplanMultipleDay = 20016
	MailingLogs = 20017
	AbsenceSum = 20018
	BirthdayList = 20019
	AbsencesEmployment = 20020
	AbsencesEmploymentCrosstable = 20021
	LoginCodeList = 20022
	SpecialReportingTasks = 20023
	EmployeeMessages = 20024
	WeekplanEmployeeMain = 20025
	WeekplanEmployeeIsTimes = 20026
	WishbookEmployee = 20027
	EmployeetimesMonthOverview = 20028
	EmployeetimesDayOverview = 20029
	EmployeetimesSum = 20030
	DetailsDayBusinessbook = 20031
	AbsencesMonth = 20032
	GroupList = 20033
	Timesjournal = 20034
	RequiredDocuments = 20035
	EmployeeMessagesAll = 20036
	NoReport = 20037
	PlantimesEmploymentWeek = 20038
	PlantimesEmploymentWeekDays = 20039
	SimpleStampList = 20040
	DayTimesDetails = 20041
	DayTimesSum = 20042
	DayTimesMonth = 20043
	DayplanMonth = 20044
	PhoneList = 20045
	PhoneListWorkplaceGroup = 20046
	CustomList = 20047
	EmployeetimesMonthOverviewEmp = 20048
	TimeAccountMonth = 20049
	TimeAccountMonthSum = 20050
	ReservationList = 20051
	EventInfoMainlist = 20052
	EventTasks = 20053
	EventEmployeeTasks = 20054
	EnterProjHourlyBase = 20055
	Projectinfo = 20056
	Protokoll = 20057
	ThemenBlatter = 20058
	WorktimesList = 20059
	EnterWorktimesList = 20060
	Notes = 20061
	ActiveDirectory = 20062
	EmploymentList = 20063
	TaskDetailstList = 20064
	SpecialTasks = 20065
	Documents = 20066
	WorktimesApproveList = 20067
	FirmTreeList = 20068
	TimesReports = 20069
	Meeting_Tagesübersicht = 20070
End Enum

Public Enum ReservierungHistorieAktionen
	Importiert = 0
	Erstellt = 1
	Geändert = 2
	Storniert = 3
End Enum

''' <summary>
''' The underlying type is Byte, so values are limited to 0 through 255.
''' </summary>
Public Enum Ruhepausen As Byte
	KeineRuhepause = 0
	Ruhepause = 1
End Enum

''' <summary>
''' Members are declared out of numeric order. Enum.GetValues returns them sorted by value
''' (Stunden, Umsatz, UmsatzStunde, Personalkosten, ...), not in the order written here.
''' </summary>
Public Enum SchwellenTypen
	UmsatzStunde = 110
	Personalkosten = 120

	Umsatz = 20
	Stunden = 10

	MitarbeiterUmsatz = 210
	MitarbeiterStundenumsatz = 220

	UmsatzProZeit = UmsatzStunde
	UmsatzProTag = 221
End Enum

Public Enum ScoreDiagramValueTyp
	None = 0
	X = 1
	Y = 2
	Z = 3
	Size = 4
End Enum

Public Enum ScoreSummaryTyp
	None = 0
	Sum = 1
	Summ = Sum
End Enum

''' <summary>
''' Typ des gelinkten Objekts (0 = AufgabenStatus)
''' </summary>
Public Enum ScrumBucketLinkTypen
	AufgabenStatus = 0
End Enum

Public Enum SerialNetVersionValues As Integer
	''' <summary>
	''' The declared order is not numeric order. Listing via Enum.GetValues gives Unbekannt
	''' last, because the sort is by unsigned magnitude, and puts CPUDongle and HarddiskDongle
	''' before NetzDongle. 0 is not a member.
	''' </summary>
	Unbekannt = -1
	LokalesDongle = 2
	NetzDongle = 8
	CPUDongle = 5
	HarddiskDongle = 6
	Lokal = LokalesDongle
	Netzwerk = NetzDongle
	CPU = CPUDongle
	Festplatte = HarddiskDongle
End Enum

Public Enum SichtbarkeitLinkTypen
	StaticallySet = 0
	Events = 1
	AufgabenOrdner = 2
End Enum

''' <summary>
''' Mögliche Werte für die Sichtbarkeit von Wiki- und Infoeinträgen (Typ 4)
''' </summary>
Public Enum Sichtbarkeitslevel
	Jeder = 0
	Leiter = 10
	Manager = 20
	Privat = 21
	Eigenen = 22
	Anfänger = 23
	Nur_Clerk = 24
	sichtbar = 25
	ohne = 26
End Enum

''' <summary>
''' Typ der Signatur
''' </summary>
Public Enum SignaturTypen As Integer
	Meeting = 0
	Support = 1
	Angebote = 2
	Rechnungen = 3
	Kunden = 4
	Mitarbeiter = 5
End Enum

Public Enum SimpleListItemLinkTypen
	Keine = 0
	Aufgaben = 1
	Projekt = 2
	None = Keine
	Projekte = Projekt
	ExplizitKeinLink = 3
	Projektfragment = 4
End Enum

Public Enum SimpleListItemStatus
	Vorbereitung = 0
	Frage = 1
	Wartend = 2
	Erledigt = 3
	''' <summary>
	''' InBearbeitung has the highest value although it is not a final state, so ordering
	''' comparisons on this enum do not follow progress.
	''' </summary>
	InBearbeitung = 4
	Offen = Vorbereitung
	Completed = Erledigt
End Enum

''' <summary>
''' Typ des gelinkten Objekts (1 = Aufgabe)
''' </summary>
Public Enum SimpleListLinkTypen
	''' <summary>
	''' Aufgabe is 0 and Projekt is 1, whatever the summary states.
	''' </summary>
	Aufgabe = 0
	Projekt = 1
	Projekte = Projekt
	Projektfragment = 2
End Enum

Public Enum SimpleListStatus
	Vorbereitung = 0
	Wartend = 1
	Fertig = 2
	Aktiv = 3
End Enum

Public Enum SmartDocxDataSourceTyp
	Mitarbeiter = 0
	Kunde = 1
	Bewerbung = 2
	[Event] = 3
	Organisationseinheit = 4
	Kundendatenblatt = 5
End Enum

''' <summary>
''' Identifikatoren für mögliche Fehlvorgaben in Sollschichtenmodellen.
''' </summary>
Public Enum SollschichtenmodellFehlvorgabeEnum As Integer
	AllesNull = 0
	WieSollVorgabe = 1
	Individuell = 2
End Enum

''' <summary>
''' Identifikatoren der möglichen Werte (Tag, Woche, Monat, Jahr) für die Option Sollzeitenbasis eines Sollschichtenmodells.
''' </summary>
Public Enum SollschichtenmodellSollzeitenbasisEnum As Integer
	Fix = 0
	ProWoche = 7
	ProMonat = 31
	ProJahr = 365
	''' <summary>
	''' ProMonatOhneFeiertage and ProJahrOhneFeiertage sit one above ProMonat and ProJahr. New
	''' members must not reuse 32 or 366.
	''' </summary>
	ProMonatOhneFeiertage = 32
	ProJahrOhneFeiertage = 366
End Enum

''' <summary>
''' Legt fest otb für eine Sollzeitenausnahme seitens Einsatzplan ein Einsatz erstellt werden soll oder nicht.
''' </summary>
Public Enum SollzeitenAusnahmeEinsatzErzeugenEnum
	EinsatzNichtErzeugen = 0
	EinsatzErzeugen = 1
End Enum

Public Enum SortOrder
	''' <summary>
	''' Aufsteigend is 0 and Absteigend is 1 by declaration order, so a default value sorts
	''' ascending.
	''' </summary>
	Aufsteigend
	Absteigend
End Enum

''' <summary>
''' Enumerationstypen für den Inhalt der Sprachausgabe
''' </summary>
Public Enum SpeechActionModes
	''' <summary>
	''' This is not a Flags enum, and All is its own value. WorkStartEnd Or Break gives 1007,
	''' not 1111, so combine and test members by equality only.
	''' </summary>
	None = 0
	WorkStartEnd = 1001
	Break = 110
	All = 1111
End Enum

''' <summary>
''' Enumerationstypen für die Art der Begrüßung
''' </summary>
Public Enum SpeechGreetingModes
	None = 0
	Greeting = 1
	GreetingAndName = 11
End Enum

Public Enum SprintPrioritäten
	Keine = -1
	Niedrig = 0
	Mittel = 1
	Hoch = 2
	SehrHoch = 3
	Akut = 4
End Enum


Public Enum SprintStatuswerte
	Vorbereitung = 0
	Wartend = 10
	Aktiv = 20
	FertigMitRestaufgaben = 30
	Fertig = 40
	Entwurf = Vorbereitung
	Geplant = Wartend
	Gestartet = Aktiv
	Geschlossen = Fertig
	Angehalten = 41
	Storniert = 42
End Enum


''' <summary>
''' Alle möglichen Sprint-Teilnehmer-Arten (Arbeiter, Leiter, Beobachter)
''' </summary>
Public Enum SprintTeilnehmerTypen
	Arbeiter = 0
	Leiter = 1
	Beobachter = 2
	Mitarbeiter = Arbeiter
End Enum

<Flags()>
Public Enum StatusHotkeyModifiers
	''' <summary>
	''' Modifiers combine bitwise; Control Or Shift is 5, and all three together are 7.
	''' </summary>
	None = 0
	Control = 1
	Alt = 2
	Shift = 4
End Enum

''' <summary>
''' Several names match TypTypen with the same number (Stellen 8, Bewerbungen 15,
''' Raumreservierung 38), but others differ (Ausschreibungen 9 against 12, Kundenprojekt 33
''' against 23, Pin 70 against 48). Map between the two by name or an explicit table, not by
''' casting the number.
''' </summary>
Public Enum StatuswerteTypen
	''' <summary>
	''' There is no zero member, so an unset 0 matches no status type.
	''' </summary>
	Task = 1
	Termin = 2
	Projekt = 3
	Stellen = 8
	Ausschreibungen = 9
	Beschreibungen = 11
	Bewerbungen = 15
	BesondereTage = 20
	Kunde = 21
	''' <summary>
	''' Ansprechpartner eines Kunden
	''' </summary>
	Ansprechpartner = 22
	''' <summary>
	''' Statusmeldungen über int. Vorkommnisse (vergangen, geplant, durchgeführt)
	''' </summary>
	SystemInfo = 23
	Werbestatus = 24
	Vertrag = 25
	Kundenpartner = 26
	AnsprechpartnerKontakt = 27
	''' <summary>
	''' Vorgänge betreffend Kunden
	''' </summary>
	Vorgang = 28
	''' <summary>
	''' Kunden-Lizenzschlüssel
	''' </summary>
	Lizenzschlüssel = 29
	Familienmitglied = 30
	FragenUndAntworten = 31
	ProContra = 32
	''' <summary>
	''' Kundenprojekt
	''' </summary>
	Kundenprojekt = 33
	Bewerbungstermin = 34
	Events = 36
	EventTeilnehmer = 37
	Raumreservierung = 38


	KassenbuchBuchung = 40
	Anforderungen = 46

	Mitarbeiterpräsenz = 50

	''' <summary>
	''' Eine Routine beendet mit Code
	''' </summary>
	SystemProgramm = 60
	Pin = 70

	Autopräsenz = 80
	Roadmap = 90
	UserStory = 91
	Goal = 92
	Chapter = 93
	Feeds = 94
	TasksStatus = Task
	TerminStatus = Termin
	ProjektStatus = Projekt
	StellenStatus = Stellen
	AusschreibungenStatus = Ausschreibungen
	BewerbungenStatus = Bewerbungen
	BesondereTageStatus = BesondereTage
	KundenStatus = Kunde
	AnsprechpartnerStatus = Ansprechpartner
	SysteminfoStatus = SystemInfo
	VertraegeStatus = Vertrag
	KundenpartnerStatus = Kundenpartner
	AnsprechpartnerKontaktStatus = AnsprechpartnerKontakt
	FamilienmitgliedStatus = Familienmitglied
	FragenUndAntwortenStatus = FragenUndAntworten
	KundenprojektStatus = Kundenprojekt
	EventState = Events
	PinFeedStatus = Feeds
	Aufgaben = Task
	Customer = Kunde
	Meeting = Termin
	Ansprechpartner_Kontakt = AnsprechpartnerKontakt
	Besondere_Tage = BesondereTage
	Fragen_und_Antworten = FragenUndAntworten
	Chapters = Chapter
	KategorieFamilienangehörige = 95
	Sales = 96
	Request = 97
	Terminated = 98
	BPForYou = 99
	Lohnabrechnung_Kommentar_Importfehler_Typ = 100
	Kategorie = 101
End Enum

Public Enum StellenStatusEnum
	''' <summary>
	''' alle nicht beendeten (VorbereitungGestartet, VorbereitungAbgeschlossen, KomplettBesetzt, TeilweiseBesetzt, KomplettUnbesetzt)
	''' </summary>
	AlleNichtBeendete = -1
	''' <summary>
	''' Bedarf im Eintrag skizziert--> Systeminfo muss angelegt werden
	''' </summary>
	VorbereitungGestartet = 0
	''' <summary>
	''' Systeminfo definiert--> Stelle ist bereit für Publikation
	''' </summary>
	VorbereitungAbgeschlossen = 100
	''' <summary>
	''' wird nur aus Dateien importiert
	''' </summary>
	KomplettBesetzt = 1000
	''' <summary>
	''' wird nur aus Dateien importiert
	''' </summary>
	TeilweiseBesetzt = 1010
	''' <summary>
	''' wird nur aus Dateien importiert
	''' </summary>
	KomplettUnbesetzt = 1020
	''' <summary>
	''' Beendet is above every other value, so every stored status other than Beendet falls
	''' between 0 and 1020. AlleNichtBeendete (-1) groups the non-ended states listed in its
	''' summary.
	''' </summary>
	Beendet = 9999
End Enum

''' <summary>
''' Mögliche interne Stellenstatuswerte.
''' </summary>
Public Enum StellenStatusInternals
	InVorbereitung = 0
	Wartend = 10
	Aktuell = 20
	Besetzt = 30
	Archiv = 40
End Enum

''' <summary>
''' Für welche Stempelzeitpunkte soll ein Foto gemacht werden?
''' </summary>
<Flags>
Public Enum StempelfotoZeitpunkt
	''' <summary>
	''' KeinFoto is 0, and HasFlag(KeinFoto) is true for every value, so test for "no photo"
	''' with = KeinFoto. Members combine bitwise; BeimKommen Or BeimGehen is 3.
	''' </summary>
	KeinFoto = 0
	BeimKommen = 1
	BeimGehen = 2
	BeimPausenanfang = 4
	BeimPausenende = 8
End Enum

Public Enum Stempeltypen
	''' <summary>Eine Kommt-Stempelung</summary>
	Kommt = 0
	''' <summary>Eine Geht-Stempelung</summary>
	Geht = 1
	''' <summary>Anfang einer Pause</summary>
	PauseStart = 2
	''' <summary>Ende einer Pause</summary>
	PauseEnde = 3
	''' <summary>Dienstgang</summary>
	Dienstgang = 4
	''' <summary>
	''' Abbrechen des Kommt, Pausenanfang, Pausenende
	''' -> gibt es nur als EventAction zum abbrechen
	''' </summary>
	Abbruch = 5
	Portal = 6
End Enum

Public Enum StickerLinktypen
	Feed = 0
End Enum

Public Enum Stickertypen
	Gut = 0
	Schlecht = 1
	Eintrag = 2
End Enum

Public Enum Subreport As Integer
	''' <summary>Meeting Detail Data</summary>
	MeetingDetail = 0
	''' <summary>Meeting Agenda</summary>
	MeetingAgenda = 1
	''' <summary>Meeting Actiones</summary>
	MeetingTasks = 2
	''' <summary>Meeting Participant List</summary>
	MeetingParticipantList = 3
	''' <summary>Meeting Notes</summary>
	MeetingNotes = 4
	''' <summary>Meeting Complete Notes</summary>
	MeetingCompleteNotes = 5
	''' <summary>Meeting None Protokoll Elements </summary>
	MeetingNoneElements = 6
	''' <summary>Employment Web Access Info</summary>
	EmploymentWebAccessInfoCover = 7
	EmploymentWebAccessInfoPage = 8
	EmploymentWebAccessInfoTutorial = 9
	Detail = MeetingDetail
	Agenda = MeetingAgenda
	Tasks = MeetingTasks
	TeilnehmerListe = MeetingParticipantList
	Notizen = MeetingNotes
	NotizenKomplett = MeetingCompleteNotes
	OhneTasks = MeetingNoneElements
	Titelblatt = EmploymentWebAccessInfoCover
	Logindaten = EmploymentWebAccessInfoPage
	AnmeldeTutorial = EmploymentWebAccessInfoTutorial
End Enum

Public Enum Syncmethoden As Integer
	''' <summary>
	''' Numbering starts at 1, so 0 means no sync method was chosen.
	''' </summary>
	SyncAgent = 1
	SyncDienst = 2
	SqlServerAgent = 3
	Agent__Programm = SyncAgent
	Agent__Dienst = SyncDienst
	Sql = SqlServerAgent
End Enum

''' <summary>
''' Mögliche Statuswerte für die Ordner eines Termins
''' </summary>
Public Enum SystemOrdnerStatuswerte
	Aktiv = 0
	Inaktiv = 1
End Enum

Public Enum Systemarten
	Server = 0
	PC = 1
	Terminal = 2
	Notebook = 3
	Tablet = 4
	TerminalS = Terminal
End Enum

Public Enum SysteminfoStatusInternals
	InVorbereitung = 0
	Wartend = 10
	Aktuell = 20
	NichtAktuell = 30
	Archiv = 40
End Enum

Public Enum TabPositions As Integer
	TopLeft = 0
	LeftTop = 1
	LeftBottom = 2
	BottomLeft = 3
	TopRight = 4
	RightTop = 5
	RightBottom = 6
	BottomRight = 7
End Enum

''' <summary>
''' Mögliche Quelltypen für einen Tagesabschnitt
''' </summary>
Public Enum TagesabschnittId As Integer
	Kein = -1
	''' <summary>
	''' Each member takes its value from Tagesabschnittsgruppen, so the two enums stay
	''' numerically equal and a cast between them keeps the meaning. Renumbering
	''' Tagesabschnittsgruppen renumbers this enum as well.
	''' </summary>
	Morgens = Tagesabschnittsgruppen.Morgens
	Mittags = Tagesabschnittsgruppen.Mittags
	Nachmittags = Tagesabschnittsgruppen.Nachmittags
	Abends = Tagesabschnittsgruppen.Abends
	Nachts = Tagesabschnittsgruppen.Nachts
End Enum

''' <summary>
''' Mögliche Quelltypen für einen Tagesabschnitt
''' </summary>
Public Enum Tagesabschnittsgruppen As Integer
	Kein = -1
	''' <summary>
	''' Kein is -1, so a default 0 matches no part of the day.
	''' </summary>
	Morgens = 1
	Mittags = 2
	Nachmittags = 3
	Abends = 4
	Nachts = 5
End Enum

Public Enum Tageswechseltypen
	''' <summary>
	''' Der Vortag
	''' </summary>
	Vortag = 0
	''' <summary>
	''' Der nächste Tag
	''' </summary>
	NaechsterTag = 1
	Nachlauf = Vortag
	j24von4bis4 = Vortag
	EntsprechendVortag = Vortag
	Vorlauf = NaechsterTag
	j24von8bis8 = NaechsterTag
	EntspechendTag = NaechsterTag
End Enum

''' <summary>
''' Zielvorgaben für die Allokation von Arbeitszeiten
''' </summary>
<Flags>
Public Enum TargetAllocationType
	''' <summary>
	''' The bits used are 1, 2, 4 and 64, and there is no zero member. Minimum Or JustSkill is
	''' 65, and the default 0 matches no named target.
	''' </summary>
	Minimum = 1
	Normal = 2
	Best = 4
	JustSkill = 64
End Enum


''' <summary>
'''Typ der Erinnerung
''' </summary>
Public Enum TaskActionErinnerungstypen
	''' <summary>Keine Erinnerung</summary>
	Keine = 0
	Popup = 1
	Email = 2
	''' <summary>Nicht implementiert</summary>
	SMS = 3
	Termintermine = 4
End Enum

Public Enum TaskActionStatus
	Erfasst = 0
	Wartend = 10
	''' <summary>
	''' vorher: Gestartet, jetzt aber eher von (In Arbeit) in InArbeit aliert
	''' </summary>
	InArbeit = 20
	Erledigt = 99
	Task = 100
End Enum

''' <summary>
''' Mögliche Werte zur Anzeige des Aufgabenstatus (theoretisch auch Erledigt)
''' </summary>
Public Enum TaskAnzeigeStatus
	NichtStorniert = 0
	Storniert = 1
	Ausgeblendet = Storniert
End Enum

''' <summary>
''' ids (TypKz) für verschiedene Aufgabenarten TASK.Art
''' </summary>
Public Enum TaskArten
	''' <summary>
	''' Numbering starts at 1 and skips ranges, so a default 0 is not a valid task type.
	''' </summary>
	Task = 1
	Memo = 2
	Support = 3
	''' <summary>
	''' To-Do hirarisch strukturierte Aufgabe mit weiteren Subtask-Informationen
	''' </summary>
	ToDo = 4
	Job = 10
	''' <summary>
	''' Probezeiteinträge gelten als Aufgaben mit dieser Nummer
	''' </summary>
	WikiEintrag = 20
	Feed = 30
	Periodenabschluss = 40
	Aufgabe = Task
	Kundensupport = Support
	Supportfall = Support
	Normal = 41
	Planended = 42
	JustForMe = 43
	Arbeitsstunden = 44
	UserStory = 45
	MeetingNotiz = 46
End Enum


''' <summary>
''' Typ der Historischen Eintragung (siehe auch TaskHistorieDBModel)
''' </summary>
Public Enum TaskHistorieAktionen
	Erstellt = 0
	Bearbeitet = 1
	StatusGewechselt = 2
	''' <summary>
	''' War auf 1 gesetzt, jetzt enthält die Prio den Typ 99 (Personenwechsel)
	''' </summary>
	BearbeiterGewechselt = 3
	SimpleListStatusGewechselt = 4
	''' <summary>
	''' Task status entries take 100 to 140 plus 199 for no status. FertigFuerTest (135) lies
	''' between Fertig and Archiv.
	''' </summary>
	AufgabenStatusGewechseltInVorbereitung = 100
	AufgabenStatusGewechseltInWartend = 110
	AufgabenStatusGewechseltInInArbeit = 120
	AufgabenStatusGewechseltInFertig = 130
	''' <summary>
	''' Aufgabe wird überprüft und getestet. Von FertigFürTest in Fertig oder in InArbeit.
	''' </summary>
	AufgabenStatusGewechseltInFertigFuerTest = 135
	AufgabenStatusGewechseltInArchiv = 140
	AufgabenStatusGewechseltInKeinenStatus = 199

	Erledigt = 200
	Aktiviert = 201
	Abgeschlossen = 202
	Gestoppt = 203
	Geparkt = 204
	Verworfen = 205
	Zugewiesen = 206
	ProjekteWaehlen = 207
	TeilnehmerWaehlen = 208
	ProjektVerantwortlichkeiten = 209
	DocumentsSelectEntity = 210
	PhasenAendern = 211
	Zuordnung = 212
	NeuerEintrag = 213
	TAACH_UI_MARKED_DONE = 214
	TAACK_RAUS_AUS_LISTE_ERLEDIGT = 215
	TAACK_TASK_MARKED_DONE = 216
	TAACX_MANUAL_DELETE_STAR_PRO_BESCHRIFTUNG = 217
	TAACH_UI_MARKED_IN_PROGRESS = 218
	TAACS_TASK_NOT_DONE_ONCE = 219
End Enum

Public Enum TaskInMyDayAnzeigen
	NichtAnzeigen = 0
	Anzeigen = 1
	Nicht_anzeigen = NichtAnzeigen
End Enum

Public Enum TaskMarkierungen
	''' <summary>
	''' Values come from declaration order, Keine 0 to Internet 9. New members must go at the
	''' end to keep stored values valid.
	''' </summary>
	Keine
	RoteFahne
	BlaueFahne
	GrueneFahne
	Frage
	Termin
	Idee
	Info
	Alarm
	Internet
	Keiner = Keine
	[Nothing] = Keine
	GruneFahne = GrueneFahne
	Alm = Alarm
End Enum

Public Enum TaskPrioritäten
	Keine = -1
	Niedrig = 0
	Mittel = 1
	Hoch = 2
	SehrHoch = 3
	''' <summary>
	''' wichtig Dringende Aufgabe
	''' </summary>
	Akut = 4
End Enum

Public Enum TaxClass
	''' <summary>
	''' 8 is not used; Flat is 9.
	''' </summary>
	NoInformation = 0
	I = 1
	II = 2
	III = 3
	IV = 4
	V = 5
	VI = 6
	NoCard = 7
	Flat = 9
	Unknown0 = NoInformation
	Unknown7 = NoCard
	P = Flat
End Enum


''' <summary>
'''Typ des Teilnehmers am geplanten Sprint
''' </summary>
Public Enum TeilnehmerTypen
	''' <summary>
	''' Teilnehmer
	''' </summary>
	Teilnehmer = 0
	Leiter = 1
	Assistent = 10
	AssistentHintergrund = 20
	SichtbarerReportEmpfaenger = 30
	UnsichtbarerReportEmpfaenger = 40
	NotSet = 41
	Ersteller = 42
	Verantwortlich = 43
	Client = 44
	External = 45
	Partner = 46
	MeetingPartner = 47
	Receiver = 48
	CopyReceiver = 49
End Enum

Public Enum TerminAgendaStatus
	InVorbereitung = 0
	InArbeit = 1
	Erledigt = 2
	''' <summary>
	''' Wartend (3) is numbered above Erledigt (2), so a check like status &gt;= Erledigt also
	''' matches waiting items.
	''' </summary>
	Wartend = 3
	Normal = 4
End Enum

''' <summary>
''' für Abstimmungen bei Terminen
''' </summary>
Public Enum TerminAlternativeVoting
	Vielleicht = 0
	Ok = 1
	NichtOk = 2
	Keine_Angabe = 3
End Enum

''' <summary>
''' Readonly Terminarten für alternative Termine
''' </summary>
Public Enum TerminAlternativenStatus
	Offen = 0
	Abgelehnt = 1
	Ausgewählt = 2
	NotSet = 3
End Enum

Public Enum TerminArten
	Termin = 0
	Meeting = 1
	Bewerbung = 2
	Normal = Termin
	Besprechung = Meeting
	Anwesenheitstermin = 3
End Enum

Public Enum TerminIstVorlage
	KeineVorlage = 0
	IstVorlage = 1
	IstKeineVorlage = KeineVorlage
	Nein = KeineVorlage
End Enum

Public Enum TerminLocations
	ImHaus = 0
	AusserHaus = 1
	Haus = ImHaus
	OnSite = ImHaus
End Enum


Public Enum TerminPrivatStati
	Öffentlich = 0
	Privat = 1
	Offen = Öffentlich
End Enum

Public Enum TerminStatusInternals
	InVorbereitung = 0
	
	''' <summary>
	''' Termin geplant, vorbereitung und Info-Aufbereitung abgeschlossen
	''' </summary>
	Wartend = 5
	InBearbeitung = 10
	Zurückgestellt = 15
	''' <summary>
	''' Fertig Termin abgeschloßen
	''' </summary>
	Fertig = 30
	Archiv = 40
End Enum

Public Enum TerminTeilnahmeStatus
	Unsicher = 0
	Abgesagt = 1
	Zugesagt = 2
	Eingeladen = 3
	NotSet = 4
	Participant = 5
	[Nothing] = 6
End Enum

''' <summary>
''' Mögliche Teilnehmerarten für einen Termin
''' </summary>
Public Enum TerminTeilnehmerarten
	Beschäftigung = 0
	Fremdteilnehmer = 1
	Ansprechpartner = 2
	Mitarbeiter = Beschäftigung
	Kunde = 3
	Fremdtermin = 4
	Bearbeiter = 5
	Genehmigt = 6
	ErstelltBearbeitet = 7
End Enum

''' <summary>
''' für Abstimmungen bei Terminen
''' </summary>
Public Enum Terminabstimmungsmethoden
	''' <summary>
	''' Beteiligte sehen das Abstimmmungsergebnis
	''' </summary>
	Öffentlich = 0
	''' <summary>
	''' Beteiligte sehen das Abstimmmungsergebnis nicht
	''' </summary>
	Anonym = 1
	Umfrage = 2
	SingleChoice = 3
End Enum

Public Enum TerminalServerTypen As Integer
	Keiner = 0
	TerminalServer = 1
	AppServer = 2
End Enum

Public Enum TerminalStatuswerte
	Inaktiv = 0
	InBetrieb = 1
End Enum

''' <summary>
''' die Priorität einer TreeList
''' </summary>
Public Enum TreeListItemFavorit
	keinFavorit = 0
	seltenesItem = 1
	''' <summary>
	''' Item wird ganz nach oben gerückt
	''' </summary>
	sehrHäufigesItem = 99
End Enum

''' <summary>
''' die Priorität einer TreeList
''' </summary>
Public Enum TreeListItemPrioritäten
	Keine = -1
	Niedrig = 0
	Mittel = 1
	Hoch = 2
	SehrHoch = 3
	''' <summary>Dringende Aufgabe</summary>
	''' <remarks>wichtig</remarks>
	Akut = 4
End Enum

''' <summary>
''' Verschiedene Status für Listen bzw. Tasks
''' </summary>
Public Enum TreeListItemState
	''' <summary>
	''' Numeric order does not follow a workflow: Frage and zurückgestellt lie between Work and
	''' OK.
	''' </summary>
	Wait = 0
	Work = 1
	Frage = 2
	zurückgestellt = 3
	OK = 4
	Cancel = 5
	Checked = OK
	Open = Wait
	Zurück = zurückgestellt
End Enum

''' <summary>
''' Typ des gelinkten Objekts (0=Beschäftigte)
''' </summary>
Public Enum TreeListLinkTyp
	Keine = 0
	Notizen = 1
	Tasks = 2
	Kundenprojekt = 3
	Sprint = 4
	Team = 5
	[Event] = 20
	Beschäftigung = 21
	Meeting = 22
	Mitarbeiter = Beschäftigung
End Enum

''' <summary>
''' Mögliche Markierungen eines Objekts  Achtung sehr ähnlich zu TaskMarkierungen
''' </summary>
Public Enum TreeListMarkierungen
	''' <summary>
	''' Values come from declaration order (Keine 0, RoteFlagge 1, BlaueFlagge 2); they match
	''' the first three TaskMarkierungen numerically.
	''' </summary>
	Keine
	RoteFlagge
	BlaueFlagge
End Enum


''' <summary>
''' Ob eine Liste in MyDay angezeigt werden soll
''' </summary>
Public Enum TreeListMyDay
	NichtInMyDayAnzeigen = 0
	InMyDayAnzeigen = 1
	[Is] = InMyDayAnzeigen
End Enum

''' <summary>
''' Verschiedene Status für Listen bzw. Tasks
''' </summary>
Public Enum TreeListStatus
	InArbeit = 0
	Erledigt = 1
End Enum
Public Enum TreeListTyp
	SimpleList = 0
	SimpleTreeList = 1
End Enum

''' <summary>
''' Typ der Tasks
''' </summary>
Public Enum TreeListVorlage
	keineVorlage = 0
	Vorlage = 1
	Ist_Vorlage = Vorlage
	Ist_keine_Vorlage = keineVorlage
End Enum

Public Enum TypTypen
	''' <summary>
	''' = RESROOM.RESROOMID
	''' </summary>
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
	Bewerbungen = 15
	Zeiträume = 16
	Geldkonten = 17
	KundenKontaktaufnahmen = 18
	Ereignis = 19
	Kundenvertrag = 20
	Lizenzschlüssel = 21
	Versandinfo = 22
	Kundenprojekt = 23
	Familienmitglied = 30
	ProContra = 32
	Bewerbungstermin = 34
	Job = 35
	Räume = 37
	Raumreservierung = 38
	EventFunction = 39
	MapMarker = 40

	Anforderungen = 46
	Mitarbeiterrolle = 47

	Pin = 48
	ZeitLeistungen = 49
	TreeListen = 50
	TreeListItems = 51

	Abrechnungslauf = 60
	AbrechnungsModellArt = 61

	''' <summary>
	''' OKR Roadmap
	''' </summary>
	Roadmap = 70

	''' <summary>
	''' OKR UserStory
	''' </summary>
	UserStory = 71

	''' <summary>
	''' OKR Goal
	''' </summary>
	Goal = 72

	''' <summary>
	''' OKR Chapter
	''' </summary>
	Chapter = 73

	''' <summary>
	''' OKR Feeds
	''' </summary>
	Feeds = 74
	Chapters = Chapter
	Familienangehörige = 75
	GeldkontoMetadaten = 76
	Project = 77
	Activity = 78
	Issue = 79
	Lead = 80
	Treelisteneinträge = 81
	EventFunktion = 82
	Angebote = 83
	BPForYou = 84
	Aufgabe = 85
	AbrechnungslaufTyp = 86
	Allgemein = 87
	Fortbildung = 88
End Enum

''' <summary>
''' Office-Enums
''' </summary>
Public Enum TätigkeitsschlüsselAusbildungsabschluss
	''' <summary>
	''' Values 7 and 8 are unused and 0 is not a member. AbschlussUnbekannt is 9, not a default.
	''' </summary>
	OhneAbschluss = 1
	AbschlussEinerBerufsausbildung = 2
	MeisterOderFachschulabschluss = 3
	Bachelor = 4
	Diplom = 5
	Promotion = 6
	AbschlussUnbekannt = 9
End Enum

Public Enum TätigkeitsschlüsselSchulabschluss
	''' <summary>
	''' 0 is not a member, so an unset value matches no school-leaving level.
	''' </summary>
	OhneSchulabschluss = 1
	Hauptschulabschluss = 2
	MittlereReife = 3
	AbiturFachabitur = 4
	AbschlussUnbekannt = 9
End Enum

Public Enum TätigkeitsschlüsselVertragsform
	''' <summary>
	''' 0 is not a member, so an unset value matches no contract form.
	''' </summary>
	UnbefristetVollzeit = 1
	UnbefristetTeilzeit = 2
	BefristetVollzeit = 3
	BefristetTeilzeit = 4
End Enum
Public Enum UmsatzMatchingOperatoren
	''' <summary>
	''' Numbering differs from OperatorEnum (Gleich is 0 here and 2 there, Kleiner 4 here and 0
	''' there), so do not cast between the two.
	''' </summary>
	Gleich = 0
	Ungleich = 1
	Groesser = 2
	GroesserGleich = 3
	Kleiner = 4
	KleinerGleich = 5
	ZwischenExklusiv = 6
	ZwischenInklusiv = 7
	Equals = Gleich
	NotEquals = Ungleich
	GreaterThan = Groesser
	GreaterThanOrEqual = GroesserGleich
	LessThan = Kleiner
	LessThanOrEqual = KleinerGleich
	Inside = ZwischenExklusiv
	InsideInclusive = ZwischenInklusiv
End Enum

''' <summary>
''' Mögliche Unternehmensformen
''' </summary>
Public Enum Unternehmensformen
	EK = 0
	NichtEingetragenerVerein = 1
	GbR = 2
	OHG = 3
	PartG = 4
	PartGmbH = 5
	Partenreederei = 6
	KG = 7
	EV = 8
	WirtschaftlicherVerein = 9
	VVaG = 10
	GmbH = 11
	UG = 12
	GGmbH = 13
	KGaA = 14
	''' <summary>
	''' Aktiengesellschaft
	''' </summary>
	AG = 15
	gAG = 16
	InvAG = 17
	AGAktG = AG
	Andere = 18
End Enum

Public Enum UrlaubsberechnungsbasisEnum
	''' <summary>
	''' Only 12 and 365 are valid, so an unset 0 names no basis.
	''' </summary>
	Monat = 12
	Tag = 365
	Monate = Monat
End Enum

Public Enum UrlaubsvorgabetypEnum
	Alter = 0
	GradDerBehinderung = 1
	Betriebszugehörigkeit = 2
	Branchenzugehörigkeit = 3
End Enum

Public Enum UrlaubszielgrößeEnum
	Jahresurlaub = 0
	ZUsätzlicherUrlaub = 1
End Enum

''' <summary>
''' Eine Skala um sich aller gerundeten Intervalle zu bedienen, die multiplikativ aufbauend auf einer Stunde
''' stehen. Die diskrete Aufteilung in Min,Std.... bis zu Sek. konvertierbar sind.
''' </summary>
Public Enum UserStoryExpenditureIntervall
	Minutes = 0
	Hours = 1
	Days = 2
	Minuten = Minutes
	Stunden = Hours
	Tage = Days
	Monthly = 3
End Enum

''' <summary>
''' Mögliche Markierungen einer UserStory
''' </summary>
Public Enum UserStoryMarker
	Keine
	RoteFlagge
	BlaueFlagge
	Keiner = Keine
	RoteFahne = RoteFlagge
	BlaueFahne = BlaueFlagge
End Enum

''' <summary>
''' Prioritäten einer UserStory
''' </summary>
Public Enum UserStoryPriority
	Keine = -1
	''' <summary>
	''' Implicit numbering continues from -1, so Niedrig is 0 and Akut is 4, the same numbers as
	''' TaskPrioritäten and SprintPrioritäten. Inserting a member here shifts every later value.
	''' </summary>
	Niedrig
	Mittel
	Hoch
	SehrHoch
	Akut
End Enum

''' <summary>
''' Typ der UserStory
''' </summary>
Public Enum UserStoryTemplate
	NoTemplate = 0
	Template = 1
	keine_Vorlage = NoTemplate
	Vorlage = Template
End Enum

''' <summary>
''' Typ der UserStory
''' </summary>
Public Enum UserStoryTyp
	Story = 0
End Enum

''' <summary>
''' Verbesserungstypen zu agilen Retros, damit wird woanders extrahiert ob weniger gut besser ist oder umgekehrt 
''' </summary>
Public Enum Verbesserungstypen As Integer
	WenigerIstBesser = 0
	MehrIstBesser = 1
End Enum

Public Enum VergleichsdatumEnum
	Jahresbeginn = 0
	Geburtstag = 1
	Beschäftigungsbeginn = 2
End Enum

''' <summary>
''' Mögliche Werte zum Setzten der Textfelder und Bedingungen für Textstyles (Bedingungswert eigenschaft + setTextfeld bei Open Xml sowie +Script über Formel)
''' </summary>
Public Enum Vergleichsoperatoren As Integer
	Gleich = 0
	Ungleich = 1
End Enum

Public Enum VertragBuchungsarten
	Keine = 0
	Gehalt = 10
End Enum

Public Enum VertragStatusInternals
	InVorbereitung = 0
	Offen = 10
	Aktuell = 20
	Ruhend = 30
	Archiv = 40
End Enum

Public Enum VertragsIntervalle
	Tag = 0
	Woche = 1
	Monat = 2
	Quartal = 3
	Jahr = 4
	Halbjahr = 5
End Enum

Public Enum VertragsZahlungsTypen
	Überweisung = 0
	Bankeinzug = 1
End Enum

''' <summary>
''' gibt das Format an indem das ViewObjekt dargestellt wird
''' </summary>
''' <remarks>Ist von Hause aus noch auf json gesetzt...</remarks>
Public Enum ViewSerializations As Integer
	''' <summary>um zu erkennen wann kein Serializations Format gewählt ist</summary>
	None = -1
	''' <summary>JavaScriptObjectNotation DB-freundliches Datenformat</summary>
	Json = 0
	''' <summary>
	''' Json is 0, so a default value means Json. None (-1) marks that no format was chosen.
	''' </summary>
	XML = 1
End Enum

Public Enum ViewTypes
	''' <summary>
	''' Members without an explicit value are numbered from 0 in declaration order (TaskList 0,
	''' Taskboard 1 ... FehlzeitenPivot 9). Inserting or reordering members changes the values
	''' already stored.
	''' </summary>
	TaskList
	''' <summary>
	''' - = 1, 'dieses ViewObjekt wird nur einmal angelegt und kann/darf auch nicht gelöscht werden  --> ID muss ebenfalls abgespeichert und zum einordnen gehandelt werden
	''' </summary>
	Taskboard
	SmartView
	TasksSmartSort
	''' <summary>
	''' Kennung der benutzerdefinierter Möglichkeiten
	''' </summary>
	Einsatzauswertung


	MonatszeitenTagesliste
	MonatszeitenMonatsliste
	Anwesenheitsliste
	Zielabweichungen
	FehlzeitenPivot


	''' <summary>
	''' The implicit members above run from 0 to 9, so up to ten more can be added after
	''' FehlzeitenPivot (10 to 19). The one after that would get 20 and silently duplicate
	''' EventBedarfe, because VB allows equal enum values.
	''' </summary>
	EventBedarfe = 20
	ZeitkontoSummen = 30
	WorktimeProductivities = 40
	EmploymentAccount = 50

End Enum

''' <summary>
''' Unterschiedliche Typen von Vorgängen
''' </summary>
Public Enum VorgangMwStTypen
	''' <summary>
	''' Values come from declaration order (Normal 0, AusserHaus 1, EU 2), so new members belong
	''' at the end.
	''' </summary>
	Normal
	AusserHaus
	EU
	OutOfHouse = AusserHaus
End Enum

''' <summary>
''' Ausgangs-/Eingangsrechnung/Gutschrift...
''' </summary>
Public Enum Vorgangsarten
	Ausgang
	Eingang
End Enum

''' <summary>
''' Ausgangs-/Eingangsrechnung/Gutschrift...
''' </summary>
Public Enum VorgangsartikelArten
	Ausgang
	Eingang
End Enum

Public Enum VorgangsartikelTypen
	Produkt = 0
	Paket = 1
	Modul = 2
End Enum

Public Enum VorgangspositionAusgabetypen
	''' <summary>
	'''Eine Position, die nicht ausgegeben wird (Titel)
	''' </summary>
	KeineAusgabe = 0
	Kein = KeineAusgabe
	''' <summary>
	''' Eine Position, die ausgegeben wird
	''' </summary>
	Ausgabe = 1

End Enum

Public Enum VorgangspositionEinschublevel
	''' <summary>
	''' In der Hauptebene
	''' </summary>
	Hauptebene = 0
	EineStufeEingerueckt = 1
End Enum

Public Enum VorgangspositionSummierungen
	''' <summary>
	''' Der Positionsbetrag wird nicht zum aktuellen Optionssummenbetrag gerechnet
	''' </summary>
	NichtInSumme = 0
	InOption = 1
	Gesamt = 2

End Enum

Public Enum VorgangspositionZeilentypen
	Position = 0
	Leerzeile = 10
	TrennzeileEinfach = 20
	TrennzeileOption = 21
	Zwischensumme = 30
	Gruppensumme = 31
	Seitenumbruch = 60
End Enum

''' <summary>
''' Unterschiedliche Typen eines Vorgangs
''' </summary>
Public Enum Vorgangstypen
	''' <summary>
	''' Values come from declaration order, Angebot 0 to Gutschrift 4. Reordering changes the
	''' meaning of stored documents.
	''' </summary>
	Angebot
	Auftrag
	Lieferung
	Rechnung
	Gutschrift
	Auftragsbestätigung = Auftrag
	Lieferschein = Lieferung
	Nachlass = 5
End Enum

Public Enum VorlagenProjektauswahl
	''' <summary>
	''' Values come from declaration order (Vorgabe 0, Auswahl 1, VonAufruf 2).
	''' </summary>
	Vorgabe
	''' <summary>
	''' Will der Benutzer ein Projekt auswählen?
	''' </summary>
	Auswahl
	''' <summary>
	''' Soll immer von diesem Fenser aus auf eine Vorlage verwiesen werden?
	''' </summary>
	VonAufruf
End Enum

''' <summary>
''' Mögliche Werte für das Geschlecht eines Beschäftigten
''' </summary>
Public Enum Wahlgeschlecht
	KeineAngabe = 0
	Männlich = 1
	Weiblich = 2
End Enum

Public Enum WaitscreenParents
	Window = 0
	Info = 1
End Enum

''' <summary>
''' Mögliche Quelltypen für einen Tagesabschnitt
''' </summary>
Public Enum WaitscreenTabPositions As Integer
	''' <summary>
	''' Values match TabPositions member for member, so a cast between the two keeps the
	''' position.
	''' </summary>
	TopLeft = 0
	LeftTop = 1
	LeftBottom = 2
	BottomLeft = 3
	TopRight = 4
	RightTop = 5
	RightBottom = 6
	BottomRight = 7
End Enum


Public Enum WaitscreenTabs As Integer
	Infoboard = 0

	''' <summary>
	''' Detailplan/Tagesplan
	''' </summary>
	Plan = 1

	''' <summary>
	''' Indizierte und gelesene Information im Eventfenster, die als Text von Plannern eingetragen wurden.
	''' </summary>
	Texts = 2

	''' <summary>
	''' Anzeige der Raumresourcenreservierung
	''' </summary>
	Reservations = 3

	''' <summary>
	''' Anzeige der für das Event anberaumten Mitarbeiter
	''' </summary>
	Employees = 4

	''' <summary>
	''' Anzeige der aufgezeichneten und geplanten Tagesinformation, Statistiken, Meetings, Fortbildungen....
	''' </summary>
	DayInfo = 5

	''' <summary>
	''' Publikation des im Hause stehenden Leistungsangebots
	''' </summary>
	Products = 6

	''' <summary>
	''' Ausstehende Angebote, Bestellungen, Lieferungen zum Event.
	''' </summary>
	Offers = 7
	Web = 8
End Enum
