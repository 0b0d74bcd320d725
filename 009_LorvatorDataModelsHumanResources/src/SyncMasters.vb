Imports System.Data.Entity

''' <summary>
''' Synchronisation and publishing settings of one customer, linked through KundeUID. A row
''' applies from NutzungAb. NutzungBis is Nullable, and Nothing means the configuration has no
''' end date. ErstelltAm and GeändertAm are documented as UTC, while EingerichtetAm, NutzungAb
''' and NutzungBis carry no such note, so compare them only on the same time basis.
''' GeändertDurch and GeändertAm are both Nullable: a row that was never changed holds Nothing
''' in each, so code that sorts or filters by last change must handle that case.
''' EingerichtetDurch, ErstelltDurch, EingerichtetAm and ErstelltAm are required, and nothing in
''' this class assigns them, so they must be set before saving. DatenbankServer, DatenbankName
''' and DatenbankServerVersion describe the SQL Server instance chosen at setup, which may also
''' be SQL Express. MomentaufnahmeIstKomprimiert is a Boolean and starts as False on a new
''' instance. All connection, publishing, snapshot and web fields are Strings without a length
''' limit and start as Nothing.
''' </summary>
Public Class SyncMasters

''' <summary>
''' Primärschlüssel
''' </summary>
''' <value>SyncMasterUID ist der Primärschlüssel für SyncMasters</value>
''' <returns>SyncMasterUID ist der Primärschlüssel für SyncMasters</returns>
''' <remarks>SyncMasterUID ist der Primärschlüssel für SyncMasters</remarks>
Public Property SyncMasterUID() As System.Guid

    ''' <summary>
    '''  Das Verzeichnis im Web zu dem dieser Datensatz gehört
    ''' </summary>
    ''' <value>KundeUID wird als UniqueIdentifier (Guid) gespeichert.</value>
    ''' <returns>KundeUID ist der Fremdschlüssel für SyncMasters</returns>
    ''' <remarks>KundeUID hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property KundeUID() As System.Guid

    ''' <summary>
    '''  Dieser Datensatz identifiziert, welcher Benutzer die Ersterstellung durchgeführt hat.
    ''' </summary>
    ''' <value>EingerichtetDurch wird als UniqueIdentifier (Guid) gespeichert.</value>
    ''' <returns>EingerichtetDurch ist der Fremdschlüssel für SyncMasters</returns>
    ''' <remarks>EingerichtetDurch hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property EingerichtetDurch() As System.Guid

    ''' <summary>
    '''  Dieser Datensatz identifiziert, welcher Benutzer die Ersterstellung durchgeführt hat.
    ''' </summary>
    ''' <value>ErstelltDurch wird als UniqueIdentifier (Guid) gespeichert.</value>
    ''' <returns>ErstelltDurch ist der Fremdschlüssel für SyncMasters</returns>
    ''' <remarks>ErstelltDurch hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property ErstelltDurch() As System.Guid

    ''' <summary>
    '''  Dieser Datensatz identifiziert, welcher Benutzer die letzte Änderung durchgeführt hat.
    ''' </summary>
    ''' <value>GeändertDurch wird als UniqueIdentifier (Guid) gespeichert.</value>
    ''' <returns>GeändertDurch ist der Fremdschlüssel für SyncMasters</returns>
    ''' <remarks>GeändertDurch hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property GeändertDurch() As System.Nullable(Of System.Guid)

    ''' <summary>
    '''  Hier wurde bei der Einrichtung festgehalten, welche Instanz von SQL Server zur Speicherung der Datensätze angepeilt werden soll (u.a. auch das SQL Express)
    ''' </summary>
    ''' <value>DatenbankName wird als Textfeld gespeichert.</value>
    ''' <returns>DatenbankName repräsentiert die Verzeichnisverwaltung-Datenbankname</returns>
    ''' <remarks>DatenbankName hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property DatenbankName() As String

    ''' <summary>
    '''  Hier wurde bei der Einrichtung festgehalten, welche Instanz von SQL Server zur Speicherung der Datensätze angepeilt werden soll (u.a. auch das SQL Express)
    ''' </summary>
    ''' <value>DatenbankServer wird als Textfeld gespeichert.</value>
    ''' <returns>DatenbankServer repräsentiert die Verzeichnisverwaltung-Datenbankserver</returns>
    ''' <remarks>DatenbankServer hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property DatenbankServer() As String

    ''' <summary>
    '''  Hier wurde bei der Einrichtung festgehalten, welche Instanz von SQL Server zur Speicherung der Datensätze angepeilt werden soll (u.a. auch das SQL Express)
    ''' </summary>
    ''' <value>DatenbankServerVersion wird als Textfeld gespeichert.</value>
    ''' <returns>DatenbankServerVersion repräsentiert die Verzeichnisverwaltung-Datenbankserverversion</returns>
    ''' <remarks>DatenbankServerVersion hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property DatenbankServerVersion() As String

    ''' <summary>
    '''  Bei der Einrichtung des Servers angegebener Datenbank-Benutzer für die Authentifizierung.
    ''' </summary>
    ''' <value>DatenbankUser wird als Textfeld gespeichert.</value>
    ''' <returns>DatenbankUser repräsentiert die Verzeichnisverwaltung-Datenbankuser</returns>
    ''' <remarks>DatenbankUser hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property DatenbankUser() As String

    ''' <summary>
    '''  Bei der Einrichtung vergebenes Passwort für den Datenbankbenutzer.
    ''' </summary>
    ''' <value>DatenbankPasswort wird als Textfeld gespeichert.</value>
    ''' <returns>DatenbankPasswort repräsentiert die Verzeichnisverwaltung-Datenbankpasswort</returns>
    ''' <remarks>DatenbankPasswort hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property DatenbankPasswort() As String

    ''' <summary>
    '''  Die Veröffentlichung (ein Nachrichtenbereich, welcher in Tabellen angelegt werden kann um Neuigkeiten, wie etwa Fahrplanänderungen, anzuzeigen).
    ''' </summary>
    ''' <value>VeröffentlichungsName wird als Textfeld gespeichert.</value>
    ''' <returns>VeröffentlichungsName repräsentiert die Verzeichnisverwaltung-Veröffentlichungsname</returns>
    ''' <remarks>VeröffentlichungsName hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property VeröffentlichungsName() As String

    ''' <summary>
    '''  Öffentlicher Server einer Organisation
    ''' </summary>
    ''' <value>VeröffentlichungsServer wird als Textfeld gespeichert.</value>
    ''' <returns>VeröffentlichungsServer repräsentiert die Verzeichnisverwaltung-Veröffentlichungsserver</returns>
    ''' <remarks>VeröffentlichungsServer hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property VeröffentlichungsServer() As String

    ''' <value>VeröffentlichungsUser wird als Textfeld gespeichert.</value>
    ''' <returns>VeröffentlichungsUser repräsentiert die Verzeichnisverwaltung-Veröffentlichungsuser</returns>
    ''' <remarks>VeröffentlichungsUser hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property VeröffentlichungsUser() As String

    ''' <value>VeröffentlichungsPasswort wird als Textfeld gespeichert.</value>
    ''' <returns>VeröffentlichungsPasswort repräsentiert die Verzeichnisverwaltung-Veröffentlichungspasswort</returns>
    ''' <remarks>VeröffentlichungsPasswort hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property VeröffentlichungsPasswort() As String

    ''' <summary>
    '''  Ordnername, welcher für die Momentaufnahmen erstellt wird
    ''' </summary>
    ''' <value>MomentaufnahmeOrdner wird als Textfeld gespeichert.</value>
    ''' <returns>MomentaufnahmeOrdner repräsentiert die Verzeichnisverwaltung-Momentaufnahmeordner</returns>
    ''' <remarks>MomentaufnahmeOrdner hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property MomentaufnahmeOrdner() As String

    ''' <value>MomentaufnahmeVirtuellesVerzeichnis wird als Textfeld gespeichert.</value>
    ''' <returns>MomentaufnahmeVirtuellesVerzeichnis repräsentiert die Verzeichnisverwaltung-Momentaufnahmevirtuellesverzeichnis</returns>
    ''' <remarks>MomentaufnahmeVirtuellesVerzeichnis hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property MomentaufnahmeVirtuellesVerzeichnis() As String

    ''' <value>MomentaufnahmeIstKomprimiert wird als Jein-Feld gespeichert.</value>
    ''' <returns>MomentaufnahmeIstKomprimiert repräsentiert die Verzeichnisverwaltung-Momentaufnahmeistkomprimiert</returns>
    ''' <remarks>MomentaufnahmeIstKomprimiert ist als Pflichtfeld deklariert.</remarks>
Public Property MomentaufnahmeIstKomprimiert() As Boolean

    ''' <summary>
    '''  Webadresse, unter welcher der Server zu erreichen ist
    ''' </summary>
    ''' <value>WebUrl wird als Textfeld gespeichert.</value>
    ''' <returns>WebUrl repräsentiert die Verzeichnisverwaltung-Weburl</returns>
    ''' <remarks>WebUrl hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property WebUrl() As String

    ''' <value>WebLogin wird als Textfeld gespeichert.</value>
    ''' <returns>WebLogin repräsentiert die Verzeichnisverwaltung-Weblogin</returns>
    ''' <remarks>WebLogin hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property WebLogin() As String

    ''' <value>WebPasswort wird als Textfeld gespeichert.</value>
    ''' <returns>WebPasswort repräsentiert die Verzeichnisverwaltung-Webpasswort</returns>
    ''' <remarks>WebPasswort hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property WebPasswort() As String

    ''' <summary>
    '''  Erstellungdatum der Konfiguration.
    ''' </summary>
    ''' <value>EingerichtetAm wird als Datum/Zeitfeld gespeichert.</value>
    ''' <returns>EingerichtetAm repräsentiert die Verzeichnisverwaltung-Eingerichtetam</returns>
    ''' <remarks>EingerichtetAm ist als Pflichtfeld deklariert.</remarks>
Public Property EingerichtetAm() As System.DateTime

    ''' <summary>
    '''  Konfiguration gilt ab diesem Datum.
    ''' </summary>
    ''' <value>NutzungAb wird als Datum/Zeitfeld gespeichert.</value>
    ''' <returns>NutzungAb repräsentiert die Verzeichnisverwaltung-Nutzungab</returns>
    ''' <remarks>NutzungAb ist als Pflichtfeld deklariert.</remarks>
Public Property NutzungAb() As System.DateTime

    ''' <summary>
    '''  Konfiguration gilt bis zu diesem Datum oder Nothing.
    ''' </summary>
    ''' <value>NutzungBis wird als Datum/Zeitfeld gespeichert.</value>
    ''' <returns>NutzungBis repräsentiert die Verzeichnisverwaltung-Nutzungbis</returns>
    ''' <remarks>NutzungBis ist als optionales Feld deklariert.</remarks>
Public Property NutzungBis() As System.Nullable(Of System.DateTime)

    ''' <summary>
    '''  Erstelldatum des Webs in UTC 
    ''' </summary>
    ''' <value>ErstelltAm wird als Datum/Zeitfeld gespeichert.</value>
    ''' <returns>ErstelltAm repräsentiert die Verzeichnisverwaltung-Erstelltam</returns>
    ''' <remarks>ErstelltAm ist als Pflichtfeld deklariert.</remarks>
Public Property ErstelltAm() As System.DateTime

    ''' <summary>
    '''  Zeitpunkt der letzten Änderung dieses Datensatzes in UTC.
    ''' </summary>
    ''' <value>GeändertAm wird als Datum/Zeitfeld gespeichert.</value>
    ''' <returns>GeändertAm repräsentiert die Verzeichnisverwaltung-Geändertam</returns>
    ''' <remarks>GeändertAm ist als optionales Feld deklariert.</remarks>
Public Property GeändertAm() As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Three navigations of the same type are needed because one navigation property follows
    ''' only one foreign key. The numeric suffix does not say which of EingerichtetDurch,
    ''' ErstelltDurch or GeändertDurch each one uses, so confirm the model mapping before
    ''' relying on a particular one. Since GeändertDurch is Nullable, whichever navigation
    ''' follows it can be Nothing even when loaded.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1() As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen2() As ADR_Beschäftigungen
    ''' <summary>
    ''' KundeUID is a non-nullable Guid, so every configuration row belongs to exactly one
    ''' customer. Overridable allows Entity Framework to lazy-load this navigation.
    ''' </summary>
    Public Overridable Property Kunden() As Kunden

End Class
