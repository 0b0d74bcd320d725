' Holds one work-time entry for the user interface: general bookkeeping, employee, worked and
' stamped times, plan values, and the event, activity, business, department and workplace it
' belongs to. Net hours are derived on each read rather than stored. Update overwrites most fields
' in place from another instance, while TimeUID keeps the entry's identity. TypeState combines
' IsBreak with whether the entry is still open, and IsTimeFromPastAndMustBeClosed builds on it to
' flag open entries from days before a deadline.
Imports HumanResourcesEnums

Namespace WorktimesStamping
  ''' <summary>
  ''' Ein Speicherobjekt für Arbeitszeiten, welches an die grafische Oberfläche übergeben wird
  ''' </summary>
  Public Class Worktime

#Region " Allgemeine Informationen "
    Public Property TimeUID As Guid
    Public Property ParentUID As Guid
    Public Property ChangedAt As Date
    Public Property ChangedByUID As Guid
    Public Property CostsFactor As Double
    Public Property CreatedAt As Date
    Public Property CreatedByUID As Guid
    Public Property Day As Date
    Public Property EmploymentState As ZeitenMitarbeiterAktion
    Public Property IsBreak As Boolean
    Public Property IsDeleted As Boolean
    Public Property Note As String
    Public Property PerformancesCount As Integer
    Public Property State As ZeitenStatusEinsatz
    Public Property WageFactor As Double
#End Region

#Region " Mitarbeiterinformationen "
    Public Property EmploymentUID As Guid
    Public Property EmploymentNickname As String
    Public Property EmploymentId As Integer
    Public Property EmploymentCompanyId As Guid
    Public Property EmploymentCompanyName As String
#End Region

#Region " Zeiten und Pause (Workingtimes) "
    Public Property WorkEnd As Date?
    Public Property WorkStart As Date
    Public Property Break As Double
    Public Property WorkedHours As Double
    ''' <summary>
    ''' Subtracts the break from gross hours on every read, e.g. 8.5 worked with a 0.5 break gives
    ''' 8.0; the result is not clamped, so a 1.0 break on 0.5 hours gives -0.5.
    ''' </summary>
    Public ReadOnly Property WorkedHoursNet As Double
      Get
        Return Me.WorkedHours - Me.Break
      End Get
    End Property
#End Region

#Region " Gestempelte Zeiten und Pause (Stamping) "
    ''' <summary>
    ''' Date.MinValue here means the entry was not stamped, which makes TypeState judge openness by
    ''' WorkEnd instead of StampedEnd.
    ''' </summary>
    Public Property StampedStart As Date
    Public Property StampedEnd As Date?
    Public Property StampedBreak As Double
    Public Property StampedHours As Double
#End Region

#Region " Plananalyse "
    Public Property PlanId As Guid?
    Public Property PlanFrom As Date?
    Public Property PlanUntil As Date?
    Public Property PlanBreak As Double?
    Public Property PlanHours As Double?
    ''' <summary>
    ''' Never returns Nothing: without PlanHours it yields 0.0, with PlanHours but no PlanBreak it
    ''' yields PlanHours, and with both it yields the difference, e.g. 7.5 planned minus a 0.5 break
    ''' gives 7.0.
    ''' </summary>
    Public ReadOnly Property PlanHoursNet As Double?
      Get
        Return If(Not Me.PlanHours.HasValue, New Double?(0.0), If(Not Me.PlanBreak.HasValue, Me.PlanHours, New Double?(Me.PlanHours.Value - Me.PlanBreak.Value)))
      End Get
    End Property
#End Region

#Region " Bereich "
    Public Property EventUID As Guid?
    Public Property EventName As String
    Public Property EventIdPrefix As String
    Public Property EventId As Integer?
    Public Property EventIdSuffix As String
    Public Property EventColor As Integer
    Public Property ActivityUID As Guid
    Public Property ActivityColor As Integer
    Public Property ActivityName As String
    Public Property ActivityShortname As String
    Public Property ActivitySortId As Integer
    Public Property BusinessUID As Guid
    Public Property BusinessColor As Integer
    Public Property BusinessName As String
    Public Property BusinessShortname As String
    Public Property BusinessSortId As Integer
    Public Property DepartmentUID As Guid
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentShortname As String
    Public Property DepartmentSortId As Integer
    Public Property WorkplaceUID As Guid
    Public Property WorkplaceColor As Integer
    Public Property WorkplaceName As String
    Public Property WorkplaceShortname As String
    Public Property WorkplaceSortId As Integer
#End Region

    ''' <summary>
    ''' Copies field values from newData into this instance, so existing references to it see the
    ''' new data. TimeUID, EmploymentId, the employment company fields, the event id prefix, number
    ''' and suffix, all plan fields and IsOpen are left unchanged, so changes to those must be
    ''' applied separately. Passing Nothing throws on the first member access.
    ''' </summary>
    Public Overloads Sub Update(newData As Worktime)
      With newData
        Me.ParentUID = .ParentUID
        Me.ChangedAt = .ChangedAt
        Me.ChangedByUID = .ChangedByUID
        Me.CostsFactor = .CostsFactor
        Me.CreatedAt = .CreatedAt
        Me.CreatedByUID = .CreatedByUID
        Me.Day = .Day
        Me.EmploymentState = .EmploymentState
        Me.IsBreak = .IsBreak
        Me.IsDeleted = .IsDeleted
        Me.Note = .Note
        Me.PerformancesCount = .PerformancesCount
        Me.State = .State
        Me.WageFactor = .WageFactor

        Me.EmploymentUID = .EmploymentUID
        Me.EmploymentNickname = .EmploymentNickname

        Me.EventUID = .EventUID
        Me.EventName = .EventName
        Me.EventColor = .EventColor

        Me.WorkEnd = .WorkEnd
        Me.WorkStart = .WorkStart
        Me.Break = .Break
        Me.WorkedHours = .WorkedHours

        Me.StampedBreak = .StampedBreak
        Me.StampedEnd = .StampedEnd
        Me.StampedHours = .StampedHours
        Me.StampedStart = .StampedStart

        Me.ActivityUID = .ActivityUID
        Me.ActivityColor = .ActivityColor
        Me.ActivityName = .ActivityName
        Me.ActivityShortname = .ActivityShortname
        Me.ActivitySortId = .ActivitySortId

        Me.BusinessColor = .BusinessColor
        Me.BusinessName = .BusinessName
        Me.BusinessShortname = .BusinessShortname
        Me.BusinessSortId = .BusinessSortId
        Me.BusinessUID = .BusinessUID

        Me.DepartmentColor = .DepartmentColor
        Me.DepartmentName = .DepartmentName
        Me.DepartmentShortname = .DepartmentShortname
        Me.DepartmentSortId = .DepartmentSortId
        Me.DepartmentUID = .DepartmentUID

        Me.WorkplaceColor = .WorkplaceColor
        Me.WorkplaceName = .WorkplaceName
        Me.WorkplaceShortname = .WorkplaceShortname
        Me.WorkplaceSortId = .WorkplaceSortId
        Me.WorkplaceUID = .WorkplaceUID
      End With
    End Sub

#Region " Zustimmungen "
    ''' <summary>
    ''' When True, TypeState counts the entry as open even if its end time is set.
    ''' </summary>
    Public Property IsOpen As Boolean
#End Region


    ''' <summary>
    ''' Ermittelt den Zustands-Typ dieser Bewegungsquelle
    ''' </summary>
    Public ReadOnly Property TypeState As WorktimeTypeState
      Get

        ' Picks the end time that decides openness by whether a stamp exists. With StampedStart at
        ' Date.MinValue, a missing WorkEnd makes the entry open; otherwise a missing StampedEnd
        ' does, and IsOpen forces open either way. E.g. a stamped start with no stamped end and
        ' WorkEnd set counts as open, so with IsBreak False the result is Open.
        Dim openEnded As Boolean = If((Me.StampedStart = Date.MinValue), Not Me.WorkEnd.HasValue, Not Me.StampedEnd.HasValue) Or Me.IsOpen

        ' Nicht Pause, ohne Endzeit: einfach offen
        Return If(Not Me.IsBreak AndAlso openEnded,
                  WorktimeTypeState.Open,
                  If(Not Me.IsBreak AndAlso Not openEnded,
                     WorktimeTypeState.Stopped,
                     If(Me.IsBreak AndAlso openEnded,
                        WorktimeTypeState.OpenBreak,
                        If(Me.IsBreak AndAlso Not openEnded,
                           WorktimeTypeState.StoppedBreak,
                           WorktimeTypeState.Open))))


      End Get
    End Property

    Public ReadOnly Property IsTimeFromPastAndMustBeClosed(deadline As Date) As Boolean
      Get
        ' Only Open and OpenBreak entries qualify, and only the date parts are compared. An entry
        ' whose Day is the day before the deadline returns True even if the deadline is just after
        ' midnight, while one on the same day returns False.
        Return If(Me.TypeState = WorktimeTypeState.Open OrElse Me.TypeState = WorktimeTypeState.OpenBreak,
                  Me.Day.Date < deadline.Date,
                  False)
      End Get
    End Property

  End Class
End Namespace
