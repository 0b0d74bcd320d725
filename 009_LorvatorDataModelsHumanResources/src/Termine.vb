''' <summary>
''' Holds one appointment record. It belongs to a firm, site and department through the non-nullable
''' FirmaUID, BetriebUID and AbteilungUID. It covers a span from Von to Bis with a GanzerTag flag,
''' and carries address text plus visibility and notification levels. Optional links are nullable
''' Guids such as KategorieUID, KundeUID or SprintUID. Many of these ids sit beside an Overridable
''' reference property of the matching type, for example FirmaUID with FST_Firmen or SprintUID with
''' Sprints. Every collection property, including Terminalternativen, starts as an empty HashSet, so
''' it is not Nothing on a new instance unless a caller assigns Nothing.
''' </summary>
Public Class Termine

    Public Property TerminUID As Guid
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property FirmaUID As Guid
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property Titel As String
    Public Property Privat As Integer
    Public Property GanzerTag As Boolean
    Public Property Von As Date
    Public Property Bis As Date
    Public Property ErinnerungAm As Date?
    Public Property PLZ As String
    Public Property Strasse As String
    Public Property Ort As String
    Public Property Text As String
    Public Property Sichtbarkeitslevel As Integer
    Public Property ErstelltAm As Date
    Public Property ErstelltVon As Guid
    Public Property StatusUID As Guid?
    Public Property Art As Integer
    Public Property Raum As String
    Public Property Storno As Boolean
    Public Property NotifyLevel As Integer
    Public Property KundeUID As Guid?
    Public Property Location As Integer
    Public Property StandardProjektUID As Guid?
    Public Property StandardKontextUID As Guid?
    Public Property KundenbetriebUID As Guid?
    Public Property KundenprojektUID As Guid?
    Public Property StandardOberaufgabeUID As Guid?
    Public Property TerminIstNochOffen As Boolean
    Public Property DokumenteOrdner As String
    Public Property DokumentePräfix As String
    Public Property DokumenteSuffix As String
    Public Property IstVorlage As Integer
    Public Property SprintUID As Nullable(Of Guid)
    Public Property EventUID As Nullable(Of Guid)

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property TerminTasks As ICollection(Of TerminTasks) = New HashSet(Of TerminTasks)
    Public Overridable Property TerminFremdteilnehmer As ICollection(Of TerminFremdteilnehmer) = New HashSet(Of TerminFremdteilnehmer)
    Public Overridable Property TerminTeilnehmer As ICollection(Of TerminTeilnehmer) = New HashSet(Of TerminTeilnehmer)
    Public Overridable Property TerminTops As ICollection(Of TerminTops) = New HashSet(Of TerminTops)
    Public Overridable Property Reservierungen As ICollection(Of Reservierungen) = New HashSet(Of Reservierungen)
    Public Overridable Property Terminalternativen As ICollection(Of Terminalternativen) = New HashSet(Of Terminalternativen)
    Public Overridable Property Kunden As Kunden
    Public Overridable Property FST_Projekte As FST_Projekte
    Public Overridable Property TaskKontexte As TaskKontexte
    Public Overridable Property Kundenbetriebe As Kundenbetriebe
    Public Overridable Property TerminKundenTeilnehmer As ICollection(Of TerminKundenTeilnehmer) = New HashSet(Of TerminKundenTeilnehmer)
    Public Overridable Property Kundenprojekte As Kundenprojekte
    Public Overridable Property PostTermine As ICollection(Of PostTermine) = New HashSet(Of PostTermine)
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Terminabstimmungen As ICollection(Of Terminabstimmungen) = New HashSet(Of Terminabstimmungen)
    Public Overridable Property Tasks As Tasks
    Public Overridable Property Sprints As Sprints
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen) = New HashSet(Of Raumreservierungen)
    Public Overridable Property Events As Events
    Public Overridable Property Buchungen As ICollection(Of Buchungen) = New HashSet(Of Buchungen)

End Class
