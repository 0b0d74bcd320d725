''' <summary>
''' Task record made of plain key, date, number and text properties plus Overridable navigation
''' properties that point to related objects. The constructor gives every collection-typed
''' navigation property an empty HashSet. Single-object references and all scalar values keep their
''' type defaults until a caller or loader assigns them. No member checks ranges or keeps a UID
''' property in step with its matching object reference.
''' </summary>
Public Class Tasks
    ''' <summary>
    ''' Creating the sets here lets callers Add to any collection on a new instance without a
    ''' Nothing check. The setters are public, so a caller can still replace a set or assign
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Me.KundenKontaktaufnahmen = New HashSet(Of KundenKontaktaufnahmen)
        Me.TaskActions = New HashSet(Of TaskActions)
        Me.TaskDocs = New HashSet(Of TaskDocs)
        Me.TaskKunden = New HashSet(Of TaskKunden)
        ' Tasks1, Tasks11 and Tasks12 each get their own set of the same element type. Adding a
        ' task to one leaves the other two unchanged.
        Me.Tasks1 = New HashSet(Of Tasks)
        Me.Tasks11 = New HashSet(Of Tasks)
        Me.Tasks12 = New HashSet(Of Tasks)
        Me.TaskSetTasks = New HashSet(Of TaskSetTasks)
        Me.TaskTags = New HashSet(Of TaskTags)
        Me.TaskVersionInfo = New HashSet(Of TaskVersionInfo)
        Me.Termine = New HashSet(Of Termine)
        Me.TerminTasks = New HashSet(Of TerminTasks)
        Me.Kundenprojekte1 = New HashSet(Of Kundenprojekte)
    End Sub

    ''' <summary>
    ''' The constructor does not assign TaskUID, so a new instance holds Guid.Empty until a value is
    ''' set. ProjektUID, BetriebUID, AbteilungUID and ErstellerUID behave the same way.
    ''' </summary>
    Public Property TaskUID As System.Guid
    Public Property ProjektUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property ErstellerUID As System.Guid
    ''' <summary>
    ''' For Nullable(Of Guid) properties, Nothing means no link is stored. This differs from the
    ''' non-nullable keys above, which cannot express an absent value.
    ''' </summary>
    Public Property KontextUID As Nullable(Of System.Guid)
    Public Property BearbeiterUID As Nullable(Of System.Guid)
    Public Property BearbeiterTeamUID As Nullable(Of System.Guid)
    Public Property ParentTaskUID As Nullable(Of System.Guid)
    Public Property StammTaskUID As Nullable(Of System.Guid)
    Public Property EpicUID As Nullable(Of System.Guid)
    Public Property GoalUID As Nullable(Of System.Guid)
    Public Property SetUID As Nullable(Of System.Guid)
    Public Property EventUID As Nullable(Of System.Guid)
    Public Property KundeUID As Nullable(Of System.Guid)
    Public Property ReservierungUID As Nullable(Of System.Guid)
    Public Property SprintUID As Nullable(Of System.Guid)
    Public Property RepeatUID As Nullable(Of System.Guid)
    Public Property StatusUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property Titel As String
    Public Property IdPrefix As String
    ''' <summary>
    ''' Id and IdPrefix are stored separately, and nothing here combines them. Like every Integer
    ''' property in this class, Id starts at 0.
    ''' </summary>
    Public Property Id As Integer
    Public Property Stars As Integer
    Public Property Markierung As Integer
    Public Property [Step] As Integer
    Public Property Prio As Integer
    ''' <summary>
    ''' ErstelltAm is a non-nullable Date, so an unset instance holds the smallest Date value rather
    ''' than Nothing.
    ''' </summary>
    Public Property ErstelltAm As Date
    Public Property Privat As Integer
    ''' <summary>
    ''' Fälligkeit and ErinnerungAm are nullable, so Nothing means no due date or reminder. Nothing
    ''' compares them with ErstelltAm.
    ''' </summary>
    Public Property Fälligkeit As Nullable(Of Date)
    Public Property ErinnerungAm As Nullable(Of Date)
    Public Property SprintSortId As Integer
    ''' <summary>
    ''' The plan, actual and cost Decimal values start at 0 and are independent. For example,
    ''' setting PlanDauerStd to 16 leaves PlanDauerTage at 0.
    ''' </summary>
    Public Property PlanDauerStd As Decimal
    Public Property PlanDauerTage As Decimal
    Public Property IstDauerStd As Decimal
    Public Property IstDauerTage As Decimal
    Public Property Plankosten As Decimal
    Public Property IstKosten As Decimal
    Public Property Preis As Decimal
    ''' <summary>
    ''' Text, RTFText and HTMLText are separate strings that nothing keeps in sync. Changing one
    ''' does not update the others.
    ''' </summary>
    Public Property Text As String
    Public Property RTFText As String
    Public Property HTMLText As String
    Public Property TicketId As String
    Public Property PlanUID As Nullable(Of System.Guid)
    Public Property BearbeiterKundeUID As Nullable(Of System.Guid)
    Public Property BearbeiterPartnerUID As Nullable(Of System.Guid)
    Public Property Art As Integer
    Public Property NotificationLevel As Integer
    Public Property AnsprechpartnerUID As Nullable(Of System.Guid)
    Public Property KundenprojektUID As Nullable(Of System.Guid)
    Public Property Farbe As Integer
    Public Property BeobachterUID As Nullable(Of System.Guid)
    Public Property AssistentUID As Nullable(Of System.Guid)
    Public Property EventAgendapunktUID As Nullable(Of System.Guid)
    Public Property EventAgendapunktZeitpunkt As Integer
    ''' <summary>
    ''' Datum, Von and Bis are all optional. No check enforces that Von is earlier than Bis.
    ''' </summary>
    Public Property Datum As Nullable(Of Date)
    Public Property Von As Nullable(Of Date)
    Public Property Bis As Nullable(Of Date)
    Public Property VorgängerUID As Nullable(Of System.Guid)
    ''' <summary>
    ''' GeplantVon and GeplantBis are likewise unchecked against each other and against Von and Bis.
    ''' </summary>
    Public Property GeplantVon As Nullable(Of Date)
    Public Property GeplantBis As Nullable(Of Date)
    Public Property InMyDayAnzeigen As Integer
    Public Property Anzeigestatus As Integer
    Public Property RaumreservierungUID As Nullable(Of System.Guid)
    Public Property MappeUID As Nullable(Of System.Guid)
    Public Property RoadmapUID As Nullable(Of System.Guid)

    ''' <summary>
    ''' Each Overridable single reference stays Nothing until assigned and can be overridden by a
    ''' derived type. Setting one, such as Kunden, does not change its key property, such as
    ''' KundeUID.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen3 As ADR_Beschäftigungen
    Public Overridable Property Agenden As Agenden
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Projekte As FST_Projekte
    Public Overridable Property FST_Teams As FST_Teams
    Public Overridable Property Reservierungen As Reservierungen
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Typen As Typen
    Public Overridable Property Ansprechpartner As Ansprechpartner
    Public Overridable Property Ansprechpartner1 As Ansprechpartner
    Public Overridable Property Ansprechpartner2 As Ansprechpartner
    Public Overridable Property Kunden As Kunden
    Public Overridable Property KundenKontaktaufnahmen As ICollection(Of KundenKontaktaufnahmen)
    Public Overridable Property Kundenprojekte As Kundenprojekte
    Public Overridable Property Repeats As Repeats
    Public Overridable Property Sprints As Sprints
    Public Overridable Property TaskActions As ICollection(Of TaskActions)
    Public Overridable Property TaskDocs As ICollection(Of TaskDocs)
    Public Overridable Property TaskGoals As TaskGoals
    Public Overridable Property TaskKontexte As TaskKontexte
    Public Overridable Property TaskKunden As ICollection(Of TaskKunden)
    ''' <summary>
    ''' Tasks1 through Tasks12 refer back to the Tasks type itself, so the object graph can contain
    ''' cycles. Code that walks these properties recursively must track the tasks it has already
    ''' visited.
    ''' </summary>
    Public Overridable Property Tasks1 As ICollection(Of Tasks)
    Public Overridable Property Tasks2 As Tasks
    Public Overridable Property Tasks11 As ICollection(Of Tasks)
    Public Overridable Property Tasks3 As Tasks
    Public Overridable Property Tasks12 As ICollection(Of Tasks)
    Public Overridable Property Tasks4 As Tasks
    Public Overridable Property TaskSets As TaskSets
    Public Overridable Property TaskSetTasks As ICollection(Of TaskSetTasks)
    Public Overridable Property TaskTags As ICollection(Of TaskTags)
    Public Overridable Property TaskVersionInfo As ICollection(Of TaskVersionInfo)
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property TerminTasks As ICollection(Of TerminTasks)
    ''' <summary>
    ''' Kundenprojekte1 is a collection, separate from the single Kundenprojekte reference. The two
    ''' are not kept consistent with each other or with KundenprojektUID.
    ''' </summary>
    Public Overridable Property Kundenprojekte1 As ICollection(Of Kundenprojekte)
    Public Overridable Property Events As Events
    Public Overridable Property Raumreservierungen As Raumreservierungen
    Public Overridable Property Aufgabenmappen As Aufgabenmappen
    Public Overridable Property Roadmaps As Roadmaps
    ''' <summary>
    ''' Like the other single navigation properties, Epics is not created by the constructor, so
    ''' reading it on a new instance yields Nothing.
    ''' </summary>
    Public Overridable Property Epics As Epics

End Class
