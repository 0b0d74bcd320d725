' A per-employee, per-day presence row that combines planned, stamped and worked times with
' organisational labels, and keeps several derived values in step as they are assigned. The
' setters drive the derived values: Day and Birthday recompute the days to birthday, PlanStart and
' StampedStart recompute lateness, work and break setters refresh the break state and break
' deadline, and WorkStart and LastMissionEndBefore refresh the rest state. Each recalculation
' reads whatever is set at that moment, so a derived value stays stale until a later setter that
' triggers it runs. PresenceState is computed on every read from the stamp flags.
Imports HumanResourcesEnums

Namespace Employees
Public Class PresenceListEntry
	Private _day As Date
	Public Property Day As Date
		Get
			Return _day
		End Get
		Set(value As Date)
			' Recompute only on a real change, because the days to birthday are measured against
			' this day's year.
			If _day <> value Then
				_day = value
				SetDaysToBirthday()
			End If
		End Set
	End Property

	Public Sub New()
		' Starts as an empty array so callers can enumerate CorrectionIds without a null check
		' unless it is later set to Nothing.
		CorrectionIds = {}
	End Sub

	''' <summary>
	''' DeadlineBreakAt is written by SetBreakDeadline; DeadlineStampoutAt is not set anywhere in
	''' this class.
	''' </summary>
	Public Property DeadlineBreakAt As Date?
	Public Property DeadlineStampoutAt As Date?

	''' <summary>
	''' Read only by PresenceState, and only while stamped in and not yet stamped out.
	''' </summary>
	Public Property HasOpenBreak As Boolean

	Private _firstBreakAt As Date?
	Public Property FirstBreakAt As Date?
		Get
			Return _firstBreakAt
		End Get
		Set(value As Date?)
			_firstBreakAt = value
			' A first break time can turn the state into ToLate, and once a break exists the break
			' deadline is cleared.
			StateBreak = GetBreakState()
			SetBreakDeadline()
		End Set
	End Property

	Private _lastMissionEndBefore As Date?
	Public Property LastMissionEndBefore As Date?
		Get
			Return _lastMissionEndBefore
		End Get
		Set(value As Date?)
			_lastMissionEndBefore = value
			' Rest state needs both this value and WorkStart, so either setter refreshes it.
			SetRestState()
		End Set
	End Property

	Private _isToLate As Boolean
	''' <summary>
	''' IsToLate, ToLateHours and ToLateMinutes are written only by SetToLateValues, which runs when
	''' PlanStart or StampedStart is set.
	''' </summary>
	Public ReadOnly Property IsToLate As Boolean
		Get
			Return _isToLate
		End Get
	End Property

	Private _toLateHours As Double
	Public ReadOnly Property ToLateHours As Double
		Get
			Return _toLateHours
		End Get
	End Property

	Private _toLateMinutes As Double
	Public ReadOnly Property ToLateMinutes As Double
		Get
			Return _toLateMinutes
		End Get
	End Property

    Public Property StateBreak As BreakStates
    Public Property StateRest As RestStates
    Public Property AbsenceUID As Guid?
    Public Property AbsenceReasonColor As Integer
    Public Property AbsenceReasonShortname As String
    Public Property ActivityUID As Guid?
    Public Property ActivityColor As Integer
    Public Property ActivityName As String
    Public Property ActivityShortname As String
    Public Property ActivitySortId As Integer
    Public Property BusinessUID As Guid
    Public Property BusinessColor As Integer
    Public Property BusinessName As String
    Public Property BusinessShortname As String
    Public Property BusinessSortId As Integer
    Public Property CompanyUID As Guid
    Public Property CompanyColor As Integer
    Public Property CompanyName As String
    Public Property CompanyShortname As String
    Public Property CompanySortId As Integer
    Public Property CostcenterUID As Guid
    Public Property CostcenterColor As Integer
    Public Property CostcenterName As String
    Public Property CostcenterShortname As String
    Public Property CostcenterSortId As Integer
    Public Property DepartmentUID As Guid
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentShortname As String
    Public Property DepartmentSortId As Integer
    Public Property EmployeeUID As Guid
    Public Property EmploymentUID As Guid

    Private _birthday As Date?
    Public Property Birthday As Date?
        Get
            Return _birthday
        End Get
        Set(value As Date?)
            _birthday = value
            SetDaysToBirthday()
        End Set
    End Property

    Private _daysToBirthday As Double
	Public ReadOnly Property DaysToBirthday As Double
		Get
			Return _daysToBirthday
		End Get
	End Property

	Public Property EmployeeId As Integer
	Public Property EmploymentName As String
	Public Property Nickname As String
	Public Property PlanUID As Guid?
	Public Property PlanBreak As Double
	Public Property PlanCosts As Double
	Public Property PlanEnd As Date?
	Public Property PlanHours As Double
	Public Property PlanHoursNetto As Double
	Public Property PlanNote As String

	Private _planStart As Date?
	Public Property PlanStart As Date?
		Get
			Return _planStart
		End Get
		Set(value As Date?)
			_planStart = value
			' Either start setter recomputes lateness, so the result is correct once both are set,
			' in any order.
			SetToLateValues()
		End Set
	End Property

	Public Property CorrectionIds() As IEnumerable(Of Guid)

	Public Property HappeningUID As Guid?
	Public Property HappeningName As String
	Public Property HappeningShortname As String
    Public Property Messages As Integer
    Public Property MessagesRead As Integer
    Public Property OrganisationUID As Guid
	Public Property OrganisationColor As Integer
	Public Property OrganisationName As String
	Public Property OrganisationShortname As String
	Public Property TerminalLoginUID As Guid?
	Public Property TerminalLoginName As String
	Public Property TerminalLoginId As Integer
	Public Property TerminalLogoutUID As Guid?
	Public Property TerminalLogoutName As String
	Public Property TerminalLogoutId As Integer

	Public Property TimeUID As Guid?
	Public Property ParentTimeUID As Guid

    Private _break As Double
	Public Property Break As Double
		Get
			Return _break
		End Get
		Set(value As Double)
			_break = value
			' Break affects only the break state, not the deadline, so the deadline is left alone
			' here.
			StateBreak = GetBreakState()
		End Set
	End Property

    Public Property Costs As Double
    Public Property EmploymentState As ZeitenMitarbeiterAktion
    Public Property HasStampedIn As Boolean
    Public Property HasStampedOut As Boolean
    Public Property IsDeleted As Boolean
    Public Property Note As String
	Public Property PerformancesCount As Integer

	Public ReadOnly Property PresenceState As PresenceStates
		Get
			' Bit 1 is stamped in and bit 2 stamped out, so a stamp-out wins over a stamp-in.
			Select Case If(HasStampedIn, 1, 0) Or If(HasStampedOut, 2, 0)
				Case 0
					Return PresenceStates.Expected

				Case 1
					' While stamped in, an open break reports InBreak instead of Present.
					Return If(HasOpenBreak, PresenceStates.InBreak, PresenceStates.Present)
				Case 2, 3
					Return PresenceStates.StampedOut
			End Select
			' The Select covers every possible value from 0 to 3, so this return is never reached.
			Return PresenceStates.Expected
		End Get
	End Property

    Public Property StampedBreak As Double
    Public Property StampedBreakRounded As Double
    Public Property StampedEnd As Date?
    Public Property StampedHours As Double
    Public Property StampedHoursNetto As Double

    Private _stampedStart As Date?
	Public Property StampedStart As Date?
		Get
			Return _stampedStart
		End Get
		Set(value As Date?)
			_stampedStart = value
			SetToLateValues()
		End Set
	End Property

    Public Property State As ZeitenStatusEinsatz

    Public Property WorkBreak As Double

    Private _workEnd As Date?
	Public Property WorkEnd As Date?
		Get
			Return _workEnd
		End Get
		Set(value As Date?)
			_workEnd = value
			StateBreak = GetBreakState()
			SetBreakDeadline()
		End Set
	End Property

	Private _workHours As Double
	Public Property WorkHours As Double
		Get
			' While the shift is open, the live elapsed time is returned instead of the stored
			' value, e.g. start 08:00 and now 11:30 gives 3.5. GetBreakState only runs when both
			' start and end are set, so it sees the stored value.
			If Not _workEnd.HasValue AndAlso _workStart.HasValue Then
                Return Math.Round((Date.Now() - _workStart.Value).TotalHours, 2)
            End If
			Return _workHours
		End Get
		Set(value As Double)
			_workHours = value
			StateBreak = GetBreakState()
		End Set
	End Property

    Public Property WorkHoursNetto As Double

	Private _workStart As Date?
	Public Property WorkStart As Date?
		Get
			Return _workStart
		End Get
		Set(value As Date?)
			_workStart = value
			' WorkStart does not refresh StateBreak; that state is updated only by the
			' FirstBreakAt, Break, WorkEnd and WorkHours setters.
			SetBreakDeadline()
			SetRestState()
		End Set
	End Property

	Public Property WorkplaceUID As Guid?
	Public Property WorkplaceColor As Integer
	Public Property WorkplaceName As String
	Public Property WorkplaceShortname As String
	Public Property WorkplaceSortId As Integer

	Private Sub SetToLateValues()
		' A positive gap means late. Plan 08:00 with stamp 08:15 gives true, 0.25 hours and 15
		' minutes. A stamp at 07:50 gives false, -0.17 and -10. If either time is missing, all
		' three values are reset.
		_isToLate = If(PlanStart.HasValue AndAlso StampedStart.HasValue, (StampedStart.Value - PlanStart.Value).TotalMinutes > 0, False)
		_toLateHours = If(PlanStart.HasValue AndAlso StampedStart.HasValue, Math.Round((StampedStart.Value - PlanStart.Value).TotalHours, 2), 0)
		_toLateMinutes = If(PlanStart.HasValue AndAlso StampedStart.HasValue, Math.Round((StampedStart.Value - PlanStart.Value).TotalMinutes, 2), 0)
	End Sub

	''' <summary>
	''' Without both start and end the state is Ok, and a break of zero or less is NoBreak. For
	''' example, 7 hours with a 0.4 break is ToShort, 9.5 hours with 0.6 is ToShort, and 7 hours
	''' with 0.5 and no first break time is ToLate.
	''' </summary>
	Private Function GetBreakState() As BreakStates
		If WorkStart.HasValue AndAlso WorkEnd.HasValue Then
			If Break > 0 Then
				' The length check comes first, so a break that is too short wins over one that is
				' late.
				If (WorkHours >= 9 AndAlso Break < 0.75) OrElse (WorkHours >= 6 AndAlso Break < 0.5) Then
					Return BreakStates.ToShort
				ElseIf (WorkHours >= 6 AndAlso Not FirstBreakAt.HasValue) OrElse (FirstBreakAt.HasValue AndAlso (FirstBreakAt.Value - WorkStart.Value).TotalHours > 6) Then
					Return BreakStates.ToLate
				Else
                    Return BreakStates.Ok
                End If
			Else
				Return BreakStates.NoBreak
			End If
		Else
            Return BreakStates.Ok
        End If
	End Function

    Private Sub SetBreakDeadline()
        ' The deadline exists only for an open shift with no break yet: a 07:00 start gives 13:00.
        ' Setting the end or a first break clears it.
        If _workStart.HasValue AndAlso Not _workEnd.HasValue AndAlso Not _firstBreakAt.HasValue Then
            DeadlineBreakAt = _workStart.Value.AddHours(6)
        Else
            DeadlineBreakAt = Nothing
        End If
    End Sub

    Private Sub SetRestState()
        If Not _workStart.HasValue OrElse Not _lastMissionEndBefore.HasValue Then
            StateRest = RestStates.RestOk
        Else
            ' Two times on the same calendar day always count as rested. Otherwise at least 11
            ' hours are needed: an end at 22:00 with a start at 07:00 the next day is 9 hours,
            ' giving Rest11h, while a 09:00 start gives RestOk.
            Dim isRested As Boolean = _workStart.Value.Date = _lastMissionEndBefore.Value.Date OrElse (_workStart.Value - _lastMissionEndBefore.Value).TotalHours >= 11
            StateRest = If(isRested, RestStates.RestOk, RestStates.Rest11h)
        End If
    End Sub

    Private Sub SetDaysToBirthday()
        If _birthday.HasValue Then
            Dim currentYear As Integer = Day.Year
            Dim birthdayMonth As Integer = _birthday.Value.Month
            Dim birthdayDay As Integer = _birthday.Value.Day
            ' In a non-leap year, 29 February would make an invalid date, so it is moved to 1
            ' March.
            If Not Date.IsLeapYear(currentYear) AndAlso birthdayMonth = 2 And birthdayDay = 29 Then
                birthdayMonth = 3
                birthdayDay = 1
            End If
            Dim birthdayThisYear = New Date(currentYear, birthdayMonth, birthdayDay)
            ' The result is negative before the birthday and positive after it: Day 10 March with
            ' a birthday on 15 March gives -5. A time of day on Day makes it fractional. With no
            ' birthday the value is 999.
            _daysToBirthday = Day.Subtract(birthdayThisYear).TotalDays
        Else
            _daysToBirthday = 999
        End If
    End Sub

End Class
End Namespace
