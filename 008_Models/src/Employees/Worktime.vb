Imports HumanResourcesEnums

Namespace Employees

    ''' <summary>
    ''' One shift entry for an employee on a given Day. It holds three sets of figures side by side:
    ''' planned (Plan*), worked (WorkStart, WorkEnd, Break, WorkedHours) and stamped (Stamped*).
    ''' Only WorkStart and StampedStart are non-nullable. A missing PlanStart, PlanEnd, WorkEnd or
    ''' StampedEnd leaves that span open, and readers must check HasValue. The setters do no checks,
    ''' so start before end, hours matching the span, and non-negative breaks are not enforced here.
    ''' CorrectionIds starts as an empty array, so it is only Nothing if a caller sets it so.
    ''' Activity, business, department and workplace each carry a name, short name, color and sort
    ''' id next to their UID. Nothing in this class keeps those fields in step when a UID is
    ''' changed.
    ''' </summary>
    Public Class Worktime

        ''' <summary>
        ''' Zeit UID
        ''' </summary>
        Public Property TimeUID As Guid

        ''' <summary>
        ''' Happening UID
        ''' </summary>
        Public Property HappeningUID As Guid?

        ''' <summary>
        ''' Schicht UID
        ''' </summary>
        Public Property ShiftUID As Guid?

        ''' <summary>
        ''' Zeitart UID
        ''' </summary>
        Public Property TimeTypeUID As Guid?

        ''' <summary>
        ''' Parent Zeit UID.
        ''' </summary>
        Public Property ParentUID As Guid

        ''' <summary>
        ''' Letzte Änderung der Zeit.
        ''' </summary>
        ''' <returns>letzter Änderungszeitpunkt</returns>
        Public Property ChangedAt As DateTime

        ''' <summary>
        ''' Die UID des Nutzers, der die letzten Änderungen vorgenommen hat.
        ''' </summary>
        Public Property ChangedByUID As Guid

        ''' <summary>
        ''' Der Faktor für die Kosten der Position.
        ''' </summary>
        Public Property CostsFactor As Double

        ''' <summary>
        ''' Zeitpunkt an dem die Zeile des Mitarbeiters erstellt wurde.
        ''' </summary>
        ''' <returns>Zeitpunkt der Erstellung</returns>
        Public Property CreatedAt As DateTime

        ''' <summary>
        ''' UID des Nutzers, der die Zeile erstellt hat.
        ''' </summary>
        Public Property CreatedByUID As Guid

        ''' <summary>
        ''' Tag an dem die Zeile befindet.
        ''' </summary>
        ''' <returns>Tag der Zeile</returns>
        Public Property Day As DateTime

        ''' <summary>
        ''' Checkstatus
        ''' </summary>
        Public Property EmploymentState As ZeitenMitarbeiterAktion

        ''' <summary>
        ''' Ist der Eintrag eine Pause.
        ''' </summary>
        Public Property IsBreak As Boolean

        ''' <summary>
        ''' Status zeigt an, dass es sich um einen gelöschten Eintrag handelt.
        ''' </summary>
        ''' <returns>Status zum Löschen</returns>
        Public Property IsDeleted As Boolean

        ''' <summary>
        ''' Notiz zu der Position.
        ''' </summary>
        Public Property Note As String

        ''' <summary>
        ''' Der Index der Verortung in der Schicht, Ist die Position mit einer Verortung verknüpft.
        ''' </summary>
        Public Property PerformancesCount As Integer

        ''' <summary>
        ''' Einsatzstatus
        ''' </summary>
        Public Property [State] As ZeitenStatusEinsatz

        ''' <summary>
        ''' Der Faktor auf den Lohn.
        ''' </summary>
        Public Property WageFactor As Double

        ''' <summary>
        ''' Einsatz UID
        ''' </summary>
        Public Property EmploymentUID As Guid

        ''' <summary>
        ''' Pseduonym des Mitarbeiters.
        ''' </summary>
        Public Property EmploymentNickname As String

        ''' <summary>
        ''' Veranstaltung UID
        ''' </summary>
        Public Property EventUID As Guid?

        ''' <summary>
        ''' Veranstaltung
        ''' </summary>
        Public Property EventName As String

        ''' <summary>
        ''' Veranstaltung Farbe
        ''' </summary>
        Public Property EventColor As Integer

        ''' <summary>
        ''' Plan UID
        ''' </summary>
        Public Property PlanUID As Guid?

        ''' <summary>
        ''' Start Plan
        ''' </summary>
        Public Property PlanStart As Date?

        ''' <summary>
        ''' Ende Plan
        ''' </summary>
        Public Property PlanEnd As Date?

        ''' <summary>
        ''' Pause lt. Plan
        ''' </summary>
        Public Property PlanBreak As Double

        ''' <summary>
        ''' Stunden lt Plan
        ''' </summary>
        Public Property PlanHours As Double

        ''' <summary>
        ''' Zeitkorrektur
        ''' </summary>
        Public Property CorrectionIds As IEnumerable(Of Guid) = New Guid() {}

        ''' <summary>
        ''' Stempelende / Arbeitsende
        ''' </summary>
        Public Property WorkEnd As Date?

        ''' <summary>
        ''' Stempelbeginn / Arbeitsbeginn
        ''' </summary>
        Public Property WorkStart As Date

        ''' <summary>
        ''' Pause Stempel
        ''' </summary>
        Public Property Break As Double

        ''' <summary>
        ''' Ist-Stunden
        ''' </summary>
        Public Property WorkedHours As Double

        ''' <summary>
        ''' Ist-Stunden netto
        ''' </summary>
        Public ReadOnly Property WorkedHoursNet As Double
            Get
                ' Computed on every read and never stored. Only the worked Break is subtracted;
                ' PlanBreak and StampedBreak play no part. Break and WorkedHours must therefore be
                ' in the same unit. Example: WorkedHours 8.5 and Break 0.5 give 8.0. The result is
                ' not clamped, so a Break larger than WorkedHours yields a negative value.
                Return WorkedHours - Break
            End Get
        End Property

        ''' <summary>
        ''' Arbeitsbeginn
        ''' </summary>
        Public Property StampedStart As Date

        ''' <summary>
        ''' Arbeitsende
        ''' </summary>
        Public Property StampedEnd As Date?

        ''' <summary>
        ''' Stempelpause
        ''' </summary>
        Public Property StampedBreak As Double

        ''' <summary>
        ''' Stempelstunden
        ''' </summary>
        Public Property StampedHours As Double

        ''' <summary>
        ''' Tätigkeit UID
        ''' </summary>
        Public Property ActivityUID As Guid

        ''' <summary>
        ''' Tätigkeit Farbe
        ''' </summary>
        Public Property ActivityColor As Integer

        ''' <summary>
        ''' Tätigkeit Bez
        ''' </summary>
        Public Property ActivityName As String

        ''' <summary>
        ''' Tätigkeit Kurz
        ''' </summary>
        Public Property ActivityShortname As String

        ''' <summary>
        ''' Tätigkeit SortId
        ''' </summary>
        Public Property ActivitySortId As Integer

        ''' <summary>
        ''' Betrieb UID
        ''' </summary>
        Public Property BusinessUID As Guid

        ''' <summary>
        ''' Betrieb Farbe
        ''' </summary>
        Public Property BusinessColor As Integer

        ''' <summary>
        ''' Betrieb Bez
        ''' </summary>
        Public Property BusinessName As String

        ''' <summary>
        ''' Betrieb Kurz
        ''' </summary>
        Public Property BusinessShortname As String

        ''' <summary>
        ''' Betrieb SortId
        ''' </summary>
        Public Property BusinessSortId As Integer

        ''' <summary>
        ''' Abteilung UID
        ''' </summary>
        Public Property DepartmentUID As Guid

        ''' <summary>
        ''' Abteilung Farbe
        ''' </summary>
        Public Property DepartmentColor As Integer

        ''' <summary>
        ''' Abteilung Bez
        ''' </summary>
        Public Property DepartmentName As String

        ''' <summary>
        ''' Abteilung Kurz
        ''' </summary>
        Public Property DepartmentShortname As String

        ''' <summary>
        ''' Abteilung SortId
        ''' </summary>
        Public Property DepartmentSortId As Integer

        ''' <summary>
        ''' Tätigkeitsstätte UID
        ''' </summary>
        Public Property WorkplaceUID As Guid

        ''' <summary>
        ''' Tätigkeitsstätte Farbe
        ''' </summary>
        Public Property WorkplaceColor As Integer

        ''' <summary>
        ''' Tätigkeitsstätte Bez
        ''' </summary>
        Public Property WorkplaceName As String

        ''' <summary>
        ''' Tätigkeitsstätte Kurz
        ''' </summary>
        Public Property WorkplaceShortname As String

        ''' <summary>
        ''' Tätigkeitsstätte SortId
        ''' </summary>
        Public Property WorkplaceSortId As Integer

    End Class

End Namespace
