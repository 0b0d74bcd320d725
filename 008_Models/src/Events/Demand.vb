' Flattens one day's work entry into a single serializable object: a planned part (From, Until,
' Break, Note, Hours) and an optional recorded part (WorkedFrom, WorkedUntil, WorkedBreak,
' WorkedNote, WorkedHours), plus the ids, names, colors and sort ids of the related activity,
' business, department, employment, shift and workplace. Instances are filled from a Plan or a
' Worktime through the constructors or CopyFrom, which write the backing fields directly so that
' filling raises no events. After that, the Break, From, Until and Note setters raise
' PlanValueChanged, and the recorded-value setters raise WorktimeValueChanged. Type is Worktime
' whenever TimeId holds a value.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums
Imports Models.Plans.Validation

Namespace Events
<DataContract()>
Public Class Demand

    ''' <summary>
    ''' Raised by the Break, From, Until and Note setters; Break raises it only when its rounded
    ''' value actually changes.
    ''' </summary>
    Public Event PlanValueChanged(sender As Demand)

    ''' <summary>
    ''' Raised on every assignment to WorkedFrom, WorkedUntil, WorkedBreak or WorkedNote, even when
    ''' the value is unchanged.
    ''' </summary>
    Public Event WorktimeValueChanged(sender As Demand)

    <DataMember()>
    Public Property EventId As Guid

    ''' <summary>
    ''' Set only by CopyFrom(Worktime) and cleared by ClearWorktimeValues; whether it has a value
    ''' decides Type.
    ''' </summary>
    <DataMember()>
    Public Property TimeId As Guid?

    ''' <summary>
    ''' Ist nie leer, weil zu TimeData/Demand immer ein Plan existieren muss
    ''' </summary>
    <DataMember()>
    Public Property PlanId As Guid?

    <DataMember()>
    Public Property CostsPerHour As Double

    <DataMember()>
    Public Property Day As DateTime

    <DataMember()>
    Public Property Hours As Double

    Public ReadOnly Property Type As DemandTypes
        Get
            ' After ClearWorktimeValues sets TimeId to Nothing, the same instance reports Plan
            ' again.
            Return If(TimeId.HasValue, DemandTypes.Worktime, DemandTypes.Plan)
        End Get
    End Property

    <DataMember()>
    Public Property PlanState As PlanStatus

    <DataMember()>
    Public Property PlanEmploymentState As PlanMitarbeiterstatus

    <DataMember()>
    Public Property WorktimeState As ZeitenStatusEinsatz

    <DataMember()>
    Public Property AbsenceId As Guid?

    <DataMember()>
    Public Property AbsenceColor As Integer

    <DataMember()>
    Public Property AbsenceShortname As String

    <DataMember()>
    Public Property ActivityId As Guid

    <DataMember()>
    Public Property ActivityColor As Integer

    <DataMember()>
    Public Property ActivityName As String

    <DataMember()>
    Public Property ActivitySortId As Integer

    <DataMember()>
    Public Property BusinessId As Guid

    <DataMember()>
    Public Property BusinessColor As Integer

    <DataMember()>
    Public Property BusinessName As String

    <DataMember()>
    Public Property BusinessShortname As String

    <DataMember()>
    Public Property DepartmentId As Guid

    <DataMember()>
    Public Property DepartmentColor As Integer

    <DataMember()>
    Public Property DepartmentName As String

    <DataMember()>
    Public Property DepartmentSortId As Integer

    <DataMember()>
    Public Property EmploymentId As Guid

    <DataMember()>
    Public Property EmployeeGender As Boolean

    <DataMember()>
    Public Property EmploymentCategory As MitarbeiterKategorie

    <DataMember()>
    Public Property EmploymentName As String

    <DataMember()>
    Public Property EmploymentCompanyId As Guid

    <DataMember()>
    Public Property EmploymentCompanyName As String

    <DataMember()>
    Public Property ShiftId As Guid

    <DataMember()>
    Public Property ShiftColor As Integer

    <DataMember()>
    Public Property ShiftShortname As String

    ''' <summary>
    ''' These backing fields are written directly by CopyFrom and ClearWorktimeValues so that
    ''' filling or clearing raises no WorktimeValueChanged.
    ''' </summary>
    Private _workedFrom As DateTime?

    Private _workedUntil As DateTime?

    Private _workedBreak As Double

    <DataMember()>
    Public Property WorkedFrom As DateTime?
        Get
            Return _workedFrom
        End Get
        Set(value As DateTime?)
            _workedFrom = value
            RaiseEvent WorktimeValueChanged(Me)
        End Set
    End Property

    <DataMember()>
    Public Property WorkedUntil As DateTime?
        Get
            Return _workedUntil
        End Get
        Set(value As DateTime?)
            _workedUntil = value
            RaiseEvent WorktimeValueChanged(Me)
        End Set
    End Property

    <DataMember()>
    Public Property WorkedBreak As Double
        Get
            Return _workedBreak
        End Get
        Set(value As Double)
            _workedBreak = value
            RaiseEvent WorktimeValueChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' A plain auto-property with no event; it is copied from the worktime rather than computed
    ''' from WorkedFrom and WorkedUntil.
    ''' </summary>
    <DataMember()>
    Public Property WorkedHours As Double

    Public ReadOnly Property WorkedHoursNetto As Double
        Get
            ' Nothing limits the result, so a break larger than the hours gives a negative value;
            ' for example, WorkedHours 8 and WorkedBreak 0.5 give 7.5.
            Return WorkedHours - WorkedBreak
        End Get
    End Property

    Private _workedNote As String

    <DataMember()>
    Public Property WorkedNote As String
        Get
            Return _workedNote
        End Get
        Set(value As String)
            _workedNote = value
            RaiseEvent WorktimeValueChanged(Me)
        End Set
    End Property

    <DataMember()>
    Public Property WorkplaceId As Guid

    <DataMember()>
    Public Property WorkplaceColor As Integer

    <DataMember()>
    Public Property WorkplaceName As String

    <DataMember()>
    Public Property WorkplaceSortId As Integer

    ''' <summary>
    ''' The plan values are serialized through these private fields, while the public wrappers below
    ''' are marked IgnoreDataMember, so each value is written once and a deserializer does not pass
    ''' through the event-raising setters.
    ''' </summary>
    <DataMember()>
    Private _break As Double

    <DataMember()>
    Private _from? As DateTime

    <DataMember()>
    Private _until As DateTime?

    <DataMember()>
    Private _note As String

    <IgnoreDataMember()>
    Public Property Break As Double
        Get
            Return _break
        End Get
        Set(value As Double)
            ' Rounding happens before the comparison. With the current value 0.5, assigning 0.504
            ' rounds to 0.5 and raises no event. Math.Round's default midpoint rule rounds 0.125
            ' to 0.12.
            value = Math.Round(value, 2)
            If _break <> value Then
                _break = value
                RaiseEvent PlanValueChanged(Me)
            End If
        End Set
    End Property

    <IgnoreDataMember()>
    Public Property From As DateTime?
        Get
            Return _from
        End Get
        Set(value As DateTime?)
            ' Unlike Break, From, Until and Note raise PlanValueChanged even when the new value
            ' equals the old one.
            _from = value
            RaiseEvent PlanValueChanged(Me)
        End Set
    End Property

    <IgnoreDataMember()>
    Public Property Until As DateTime?
        Get
            Return _until
        End Get
        Set(value As DateTime?)
            _until = value
            RaiseEvent PlanValueChanged(Me)
        End Set
    End Property

    <IgnoreDataMember()>
    Public Property Note As String
        Get
            Return _note
        End Get
        Set(value As String)
            _note = value
            RaiseEvent PlanValueChanged(Me)
        End Set
    End Property

    Public ReadOnly Property NettoHours As Double
        Get
            ' Hours is never recomputed from From and Until, so changing those times leaves
            ' NettoHours unchanged; for example, Hours 8 and Break 0.75 give 7.25.
            Return Hours - Break
        End Get
    End Property

    ''' <summary>
    ''' This property and the three after it have no DataMember, so under the DataContract they are
    ''' dropped when the object is serialized.
    ''' </summary>
    Public Property EmploymentHasValidUsability As Boolean

    Public Property PlanOverlappings As PlanOverlappingResult
    Public Property ViolatedValidationRule As PlanValidationRule
    Public Property ContractViolationType As ContractViolationTypes

    Public Sub New()
    End Sub

    Public Sub New(plan As Models.Plans.Plan)
        ' Both constructors delegate to CopyFrom, so a Nothing argument yields an instance with
        ' default values.
        CopyFrom(plan)
    End Sub

    Public Sub New(time As Models.Worktimes.Worktime)
        CopyFrom(time)
    End Sub

    ''' <summary>
    ''' This clears only the recorded side, and Type falls back to Plan. Plan values and
    ''' WorktimeState stay as they are. The note becomes an empty string, not Nothing, and no
    ''' WorktimeValueChanged is raised.
    ''' </summary>
    Public Sub ClearWorktimeValues()
        TimeId = Nothing
        _workedBreak = 0
        _workedFrom = Nothing
        _workedUntil = Nothing
        _workedNote = String.Empty
        WorkedHours = 0
    End Sub

    Public Function Copy() As Demand
        ' This is a shallow copy: reference-typed members are shared with the original. The copied
        ' event delegate fields mean the copy notifies the same subscribers.
        Return DirectCast(MemberwiseClone(), Demand)
    End Function

    ''' <summary>
    ''' TimeId and the recorded values are left untouched, so calling this on an instance that
    ''' already has a TimeId keeps its Type as Worktime.
    ''' </summary>
    Public Sub CopyFrom(plan As Models.Plans.Plan)
        If plan IsNot Nothing Then
            EventId = plan.EventId.Value
            PlanId = plan.PlanId
            CostsPerHour = plan.Costs
            Day = plan.Day
            Hours = plan.Hours

            ActivityColor = plan.ActivityColor
            ActivityId = plan.ActivityId
            ActivityName = plan.ActivityName
            ActivitySortId = plan.ActivitySortId

            BusinessColor = plan.BusinessColor
            BusinessId = plan.BusinessId
            BusinessName = plan.BusinessName
            BusinessShortname = plan.BusinessShortname

            DepartmentColor = plan.DepartmentColor
            DepartmentId = plan.DepartmentId
            DepartmentName = plan.DepartmentName
            DepartmentSortId = plan.DepartmentSortId

            EmployeeGender = plan.EmployeeGender
            EmploymentCategory = plan.EmploymentCategory
            EmploymentCompanyId = plan.EmploymentCompanyId
            EmploymentCompanyName = plan.EmploymentCompanyName
            EmploymentId = plan.EmploymentId
            EmploymentName = plan.EmploymentNickname

            PlanState = plan.State
            PlanEmploymentState = plan.EmploymentState

            ShiftColor = plan.ShiftColor
            ShiftId = plan.ShiftId
            ShiftShortname = plan.ShiftShortname

            WorkplaceId = plan.WorkplaceId
            WorkplaceColor = plan.WorkplaceColor
            WorkplaceName = plan.WorkplaceName
            WorkplaceSortId = plan.WorkplaceSortId

            ' Writing the fields bypasses the Break setter, so no event fires and the plan's break
            ' is stored without rounding.
            _break = plan.Break
            _from = plan.From
            _until = plan.Until
            _note = plan.Note
        End If
    End Sub

    Public Sub CopyFrom(time As Models.Worktimes.Worktime)
        If time IsNot Nothing Then
            EventId = time.EventId.Value
            PlanId = time.PlanId
            ' Worktime supplies CostsFactor rather than Costs, and it becomes CostsPerHour.
            CostsPerHour = time.CostsFactor
            Day = time.Day

            ActivityColor = time.ActivityColor
            ActivityId = time.ActivityId
            ActivityName = time.ActivityName
            ActivitySortId = time.ActivitySortId

            BusinessColor = time.BusinessColor
            BusinessId = time.BusinessId
            BusinessName = time.BusinessName
            BusinessShortname = time.BusinessShortname

            DepartmentColor = time.DepartmentColor
            DepartmentId = time.DepartmentId
            DepartmentName = time.DepartmentName
            DepartmentSortId = time.DepartmentSortId

            EmployeeGender = time.EmploymentGender
            EmploymentCategory = time.EmploymentCategory
            EmploymentCompanyId = time.EmploymentCompanyId
            EmploymentCompanyName = time.EmploymentCompanyName
            EmploymentId = time.EmploymentId
            EmploymentName = time.EmploymentNickname

            ShiftColor = time.ShiftColor
            ' A worktime without a shift stores Guid.Empty, because ShiftId here is not nullable.
            ShiftId = If(time.ShiftId, Guid.Empty)
            ShiftShortname = time.ShiftShortname

            TimeId = time.Id
            WorkplaceId = time.WorkplaceId
            WorkplaceColor = time.WorkplaceColor
            WorkplaceName = time.WorkplaceName
            WorkplaceSortId = time.WorkplaceSortId

            ' Only WorktimeState is taken from the worktime; PlanState and PlanEmploymentState
            ' keep their previous values.
            WorktimeState = time.State

            _workedBreak = time.Break
            _workedFrom = time.WorkStart
            _workedUntil = time.WorkEnd
            _workedNote = time.Note

            WorkedHours = time.WorkedHours

            ' The planned side is also filled from the worktime's PlanStart, PlanEnd, PlanNote and
            ' PlanHours, so NettoHours works for entries built from a Worktime.
            _from = time.PlanStart
            _until = time.PlanEnd
            _note = time.PlanNote
            Hours = time.PlanHours
        End If
    End Sub

End Class
End Namespace
