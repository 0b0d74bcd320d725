' Holds one planned work assignment as a mutable record. It stores its own times, break, hours,
' costs and status enums, and next to each related entity's id it keeps copies of that entity's
' display data: color, name, short name and sort id. The class serves as an IPlanValidationSource
' through PlanId, Day, Break, From, Hours, Until and the activity, business, department,
' employment and workplace ids. Only From and Until raise change notifications through the
' inherited OnPropertyChanged. Copy produces a shallow clone. The CopyFrom overloads overwrite
' fields from another Plan or from a Business, Department, Workplace or Activity, and do nothing
' when passed Nothing.
Imports Models.Plans.Validation
Imports Models.Assignment
Imports HumanResourcesEnums

Namespace Plans
''' <summary>
''' Every property is a plain field wrapper with no validation, so any combination of values can be
''' stored, including an Until before From or a Break larger than Hours.
''' </summary>
Public Class Plan
    Inherits NotifierObject
    Implements IPlanValidationSource

    ''' <summary>
    ''' Nothing is initialised, so a new plan starts with Guid.Empty ids, Date.MinValue dates, zero
    ''' numbers, enum members with value 0 and Nothing in every string and nullable field until a
    ''' caller or CopyFrom fills them.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Backing field for PlanId; the field and property names differ, so searches for one will not
    ''' find the other.
    ''' </summary>
    Private _Id As Guid
    ''' <summary>
    ''' Setting this does not notify listeners, and CopyFrom(Plan) overwrites it, so a plan that
    ''' copies another also takes over its identity.
    ''' </summary>
    Public Property PlanId As Guid Implements IPlanValidationSource.PlanId
        Get
            Return Me._Id
        End Get
        Set(value As Guid)
            Me._Id = value
        End Set
    End Property

    Private _CostsModelId As Guid
    Public Property CostsModelId As Guid
        Get
            Return Me._CostsModelId
        End Get
        Set(value As Guid)
            Me._CostsModelId = value
        End Set
    End Property

    Private _DayPartId As Guid
    Public Property DayPartId As Guid
        Get
            Return Me._DayPartId
        End Get
        Set(value As Guid)
            Me._DayPartId = value
        End Set
    End Property

    Private _HappeningId As Guid
    Public Property HappeningId As Guid
        Get
            Return Me._HappeningId
        End Get
        Set(value As Guid)
            Me._HappeningId = value
        End Set
    End Property

    Private _TimeTypeId As Guid
    Public Property TimeTypeId As Guid
        Get
            Return Me._TimeTypeId
        End Get
        Set(value As Guid)
            Me._TimeTypeId = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for Day; the field name and the property name differ.
    ''' </summary>
    Private _BookingDate As Date
    ''' <summary>
    ''' A non-nullable date, unlike From and Until, so an unset plan reports Date.MinValue here
    ''' rather than Nothing.
    ''' </summary>
    Public Property Day As Date Implements IPlanValidationSource.Day
        Get
            Return Me._BookingDate
        End Get
        Set(value As Date)
            Me._BookingDate = value
        End Set
    End Property

    Private _Break As Double
    ''' <summary>
    ''' HoursNet subtracts this from Hours, so both must be kept in the same unit; nothing links it
    ''' to the Break1 and Break2 time pairs below.
    ''' </summary>
    Public Property [Break] As Double Implements IPlanValidationSource.Break
        Get
            Return Me._Break
        End Get
        Set(value As Double)
            Me._Break = value
        End Set
    End Property


    Private _from As Date?
    ''' <summary>
    ''' The setter compares with the shared Object.Equals, so Nothing against Nothing and equal
    ''' dates raise no event, while Nothing against a value does. The event name is a string literal
    ''' and has to be changed by hand if the property is renamed.
    ''' </summary>
    Public Property [From] As Date? Implements IPlanValidationSource.From
        Get
            Return Me._from
        End Get
        Set(value As Date?)
            If Not Equals(Me._from, value) Then
                Me._from = value
                OnPropertyChanged("From")
            End If
        End Set
    End Property


    Private _Hours As Double
    ''' <summary>
    ''' Changing Hours raises no notification, so bindings on Hours or HoursNet are not refreshed by
    ''' this setter.
    ''' </summary>
    Public Property Hours As Double Implements IPlanValidationSource.Hours
        Get
            Return Me._Hours
        End Get
        Set(value As Double)
            Me._Hours = value
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read and never stored, e.g. Hours 8.5 and Break 0.5 give 8.0; Break 1.0
    ''' with Hours 0.5 gives -0.5, since no floor is applied. No change event is ever raised for it,
    ''' because neither Hours nor Break notifies.
    ''' </summary>
    Public ReadOnly Property HoursNet As Double
        Get
            Return Me.Hours - Me.Break
        End Get
    End Property

    Private _until As Date?
    ''' <summary>
    ''' Follows the same rule as From: the "Until" event fires only when the stored nullable value
    ''' actually differs from the new one.
    ''' </summary>
    Public Property Until As Date? Implements IPlanValidationSource.Until
        Get
            Return Me._until
        End Get
        Set(Value As Date?)
            If Not Equals(Me._until, Value) Then
                Me._until = Value
                OnPropertyChanged("Until")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The two break windows are independent nullable pairs; setting them neither recalculates
    ''' Break nor checks that they lie between From and Until.
    ''' </summary>
    Private _Break1From As Date?
    Public Property Break1From As Date?
        Get
            Return Me._Break1From
        End Get
        Set(value As Date?)
            Me._Break1From = value
        End Set
    End Property

    Private _Break1Until As Date?
    Public Property Break1Until As Date?
        Get
            Return Me._Break1Until
        End Get
        Set(value As Date?)
            Me._Break1Until = value
        End Set
    End Property

    Private _Break2From As Date?
    Public Property Break2From As Date?
        Get
            Return Me._Break2From
        End Get
        Set(value As Date?)
            Me._Break2From = value
        End Set
    End Property

    Private _Break2Until As Date?
    Public Property Break2Until As Date?
        Get
            Return Me._Break2Until
        End Get
        Set(value As Date?)
            Me._Break2Until = value
        End Set
    End Property

    ''' <summary>
    ''' Costs and DefaultSalary are stored as given; nothing in this class derives one from the
    ''' other or from Hours.
    ''' </summary>
    Private _Costs As Double
    Public Property Costs As Double
        Get
            Return Me._Costs
        End Get
        Set(value As Double)
            Me._Costs = value
        End Set
    End Property

    Private _DefaultSalary As Double
    Public Property DefaultSalary As Double
        Get
            Return Me._DefaultSalary
        End Get
        Set(value As Double)
            Me._DefaultSalary = value
        End Set
    End Property

    ''' <summary>
    ''' EmploymentState and EmploymentStateNote are independent; setting the state neither clears
    ''' nor requires a note.
    ''' </summary>
    Private _EmploymentState As PlanMitarbeiterstatus
    Public Property EmploymentState As PlanMitarbeiterstatus
        Get
            Return Me._EmploymentState
        End Get
        Set(value As PlanMitarbeiterstatus)
            Me._EmploymentState = value
        End Set
    End Property

    Private _EmploymentStateNote As String
    Public Property EmploymentStateNote As String
        Get
            Return Me._EmploymentStateNote
        End Get
        Set(value As String)
            Me._EmploymentStateNote = value
        End Set
    End Property

    Private _Note As String
    Public Property Note As String
        Get
            Return Me._Note
        End Get
        Set(value As String)
            Me._Note = value
        End Set
    End Property

    Private _State As PlanStatus
    Public Property State As PlanStatus
        Get
            Return Me._State
        End Get
        Set(value As PlanStatus)
            Me._State = value
        End Set
    End Property

    Private _SwitchState As PlanTauschstatus
    Public Property SwitchState As PlanTauschstatus
        Get
            Return Me._SwitchState
        End Get
        Set(value As PlanTauschstatus)
            Me._SwitchState = value
        End Set
    End Property

    Private _Type As PlanEinsatztyp
    Public Property Type As PlanEinsatztyp
        Get
            Return Me._Type
        End Get
        Set(value As PlanEinsatztyp)
            Me._Type = value
        End Set
    End Property

    ''' <summary>
    ''' UnmannedPlanState is kept separate from State and Type, and no code here keeps the three
    ''' consistent.
    ''' </summary>
    Private _UnmannedPlanState As PlanFreierEinsatzStatus
    Public Property UnmannedPlanState As PlanFreierEinsatzStatus
        Get
            Return Me._UnmannedPlanState
        End Get
        Set(value As PlanFreierEinsatzStatus)
            Me._UnmannedPlanState = value
        End Set
    End Property

    Private _Source As PlanQuelle
    Public Property Source As PlanQuelle
        Get
            Return Me._Source
        End Get
        Set(value As PlanQuelle)
            Me._Source = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, unlike most ids here, so a plan without a source id holds Nothing rather than
    ''' Guid.Empty.
    ''' </summary>
    Private _SourceId As Guid?
    Public Property SourceId As Guid?
        Get
            Return Me._SourceId
        End Get
        Set(value As Guid?)
            Me._SourceId = value
        End Set
    End Property

    ''' <summary>
    ''' The change and creation stamps are plain values; no setter in this class updates ChangedAt
    ''' or ChangedBy automatically.
    ''' </summary>
    Private _ChangedAt As Date
    Public Property ChangedAt As Date
        Get
            Return Me._ChangedAt
        End Get
        Set(value As Date)
            Me._ChangedAt = value
        End Set
    End Property

    Private _ChangedBy As Guid
    Public Property ChangedBy As Guid
        Get
            Return Me._ChangedBy
        End Get
        Set(value As Guid)
            Me._ChangedBy = value
        End Set
    End Property

    Private _CreatedAt As Date
    Public Property CreatedAt As Date
        Get
            Return Me._CreatedAt
        End Get
        Set(value As Date)
            Me._CreatedAt = value
        End Set
    End Property

    Private _CreatorId As Guid
    Public Property CreatorId As Guid
        Get
            Return Me._CreatorId
        End Get
        Set(value As Guid)
            Me._CreatorId = value
        End Set
    End Property

    ''' <summary>
    ''' PublishedAt and PublishedBy are separate nullable fields; nothing forces both to be set or
    ''' both to be Nothing.
    ''' </summary>
    Private _PublishedAt As Date?
    Public Property PublishedAt As Date?
        Get
            Return Me._PublishedAt
        End Get
        Set(value As Date?)
            Me._PublishedAt = value
        End Set
    End Property

    Private _PublishedBy As Guid?
    Public Property PublishedBy As Guid?
        Get
            Return Me._PublishedBy
        End Get
        Set(value As Guid?)
            Me._PublishedBy = value
        End Set
    End Property

    Private _ActivityId As Guid
    ''' <summary>
    ''' The activity id and its display fields below are filled together by CopyFrom(Activity), but
    ''' setting this id alone leaves the name, color and sort id of the previous activity in place.
    ''' </summary>
    Public Property ActivityId As Guid Implements IPlanValidationSource.ActivityId
        Get
            Return Me._ActivityId
        End Get
        Set(value As Guid)
            Me._ActivityId = value
        End Set
    End Property

    ''' <summary>
    ''' Colors across this class are stored as Integer values and copied straight from the source
    ''' entity's Color property.
    ''' </summary>
    Private _ActivityColor As Integer
    Public Property ActivityColor As Integer
        Get
            Return Me._ActivityColor
        End Get
        Set(value As Integer)
            Me._ActivityColor = value
        End Set
    End Property

    Private _ActivityName As String
    Public Property ActivityName As String
        Get
            Return Me._ActivityName
        End Get
        Set(value As String)
            Me._ActivityName = value
        End Set
    End Property

    Private _ActivityShortname As String
    Public Property ActivityShortname As String
        Get
            Return Me._ActivityShortname
        End Get
        Set(value As String)
            Me._ActivityShortname = value
        End Set
    End Property

    Private _ActivitySortId As Integer
    Public Property ActivitySortId As Integer
        Get
            Return Me._ActivitySortId
        End Get
        Set(value As Integer)
            Me._ActivitySortId = value
        End Set
    End Property

    Private _BusinessId As Guid
    ''' <summary>
    ''' Setting this id alone does not refresh the other business fields, which keep whatever was
    ''' copied earlier.
    ''' </summary>
    Public Property BusinessId As Guid Implements IPlanValidationSource.BusinessId
        Get
            Return Me._BusinessId
        End Get
        Set(value As Guid)
            Me._BusinessId = value
        End Set
    End Property

    Private _BusinessColor As Integer
    Public Property BusinessColor As Integer
        Get
            Return Me._BusinessColor
        End Get
        Set(value As Integer)
            Me._BusinessColor = value
        End Set
    End Property

    Private _BusinessName As String
    Public Property BusinessName As String
        Get
            Return Me._BusinessName
        End Get
        Set(value As String)
            Me._BusinessName = value
        End Set
    End Property

    Private _BusinessShortname As String
    ''' <summary>
    ''' Not written by CopyFrom(Business), so it keeps its old value when the business is replaced
    ''' through that overload.
    ''' </summary>
    Public Property BusinessShortname As String
        Get
            Return Me._BusinessShortname
        End Get
        Set(value As String)
            Me._BusinessShortname = value
        End Set
    End Property

    Private _BusinessSortId As Integer
    Public Property BusinessSortId As Integer
        Get
            Return Me._BusinessSortId
        End Get
        Set(value As Integer)
            Me._BusinessSortId = value
        End Set
    End Property

    ''' <summary>
    ''' BusinessDayChangeType and BusinessDayChange are also not written by CopyFrom(Business); only
    ''' direct assignment or CopyFrom(Plan) changes them.
    ''' </summary>
    Private _BusinessDayChangeType As Tageswechseltypen
    Public Property BusinessDayChangeType As Tageswechseltypen
        Get
            Return Me._BusinessDayChangeType
        End Get
        Set(value As Tageswechseltypen)
            Me._BusinessDayChangeType = value
        End Set
    End Property

    Private _BusinessDayChange As TimeSpan
    Public Property BusinessDayChange As TimeSpan
        Get
            Return Me._BusinessDayChange
        End Get
        Set(value As TimeSpan)
            Me._BusinessDayChange = value
        End Set
    End Property

    ''' <summary>
    ''' Cost center fields have no CopyFrom overload of their own and no short name; they are set
    ''' directly or taken over from another Plan.
    ''' </summary>
    Private _CostcenterId As Guid
    Public Property CostcenterId As Guid
        Get
            Return Me._CostcenterId
        End Get
        Set(value As Guid)
            Me._CostcenterId = value
        End Set
    End Property

    Private _CostcenterColor As Integer
    Public Property CostcenterColor As Integer
        Get
            Return Me._CostcenterColor
        End Get
        Set(value As Integer)
            Me._CostcenterColor = value
        End Set
    End Property

    Private _CostcenterName As String
    Public Property CostcenterName As String
        Get
            Return Me._CostcenterName
        End Get
        Set(value As String)
            Me._CostcenterName = value
        End Set
    End Property

    Private _CostcenterSortId As Integer
    Public Property CostcenterSortId As Integer
        Get
            Return Me._CostcenterSortId
        End Get
        Set(value As Integer)
            Me._CostcenterSortId = value
        End Set
    End Property

    Private _DepartmentId As Guid
    ''' <summary>
    ''' Set together with its four display fields by CopyFrom(Department), which fills all five.
    ''' </summary>
    Public Property DepartmentId As Guid Implements IPlanValidationSource.DepartmentId
        Get
            Return Me._DepartmentId
        End Get
        Set(value As Guid)
            Me._DepartmentId = value
        End Set
    End Property

    Private _DepartmentColor As Integer
    Public Property DepartmentColor As Integer
        Get
            Return Me._DepartmentColor
        End Get
        Set(value As Integer)
            Me._DepartmentColor = value
        End Set
    End Property

    Private _DepartmentName As String
    Public Property DepartmentName As String
        Get
            Return Me._DepartmentName
        End Get
        Set(value As String)
            Me._DepartmentName = value
        End Set
    End Property

    Private _DepartmentShortname As String
    Public Property DepartmentShortname As String
        Get
            Return Me._DepartmentShortname
        End Get
        Set(value As String)
            Me._DepartmentShortname = value
        End Set
    End Property

    Private _DepartmentSortId As Integer
    Public Property DepartmentSortId As Integer
        Get
            Return Me._DepartmentSortId
        End Get
        Set(value As Integer)
            Me._DepartmentSortId = value
        End Set
    End Property

    Private _EmploymentId As Guid
    ''' <summary>
    ''' The employment id and the employment fields below have no entity overload of CopyFrom; they
    ''' come from direct assignment or from another Plan.
    ''' </summary>
    Public Property EmploymentId As Guid Implements IPlanValidationSource.EmploymentId
        Get
            Return Me._EmploymentId
        End Get
        Set(value As Guid)
            Me._EmploymentId = value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean with no mapping to named values in this class, so its meaning rests on the code
    ''' that fills it.
    ''' </summary>
    Private _EmployeeGender As Boolean
    Public Property EmployeeGender As Boolean
        Get
            Return Me._EmployeeGender
        End Get
        Set(value As Boolean)
            Me._EmployeeGender = value
        End Set
    End Property

    Private _EmploymentCategory As MitarbeiterKategorie
    Public Property EmploymentCategory As MitarbeiterKategorie
        Get
            Return Me._EmploymentCategory
        End Get
        Set(value As MitarbeiterKategorie)
            Me._EmploymentCategory = value
        End Set
    End Property

    Private _EmploymentNickname As String
    Public Property EmploymentNickname As String
        Get
            Return Me._EmploymentNickname
        End Get
        Set(value As String)
            Me._EmploymentNickname = value
        End Set
    End Property

    Private _EmploymentCode As Integer
    Public Property EmploymentCode As Integer
        Get
            Return Me._EmploymentCode
        End Get
        Set(value As Integer)
            Me._EmploymentCode = value
        End Set
    End Property

    Private _EmploymentCompanyId As Guid
    Public Property EmploymentCompanyId As Guid
        Get
            Return Me._EmploymentCompanyId
        End Get
        Set(value As Guid)
            Me._EmploymentCompanyId = value
        End Set
    End Property

    Private _EmploymentCompanyName As String
    Public Property EmploymentCompanyName As String
        Get
            Return Me._EmploymentCompanyName
        End Get
        Set(value As String)
            Me._EmploymentCompanyName = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, unlike ShiftId or WorkplaceId, so a plan without an event holds Nothing rather
    ''' than Guid.Empty.
    ''' </summary>
    Private _EventId As Guid?
    Public Property EventId As Guid?
        Get
            Return Me._EventId
        End Get
        Set(value As Guid?)
            Me._EventId = value
        End Set
    End Property

    Private _EventName As String
    Public Property EventName As String
        Get
            Return Me._EventName
        End Get
        Set(value As String)
            Me._EventName = value
        End Set
    End Property

    ''' <summary>
    ''' Shift data has only id, color and short name here, and no CopyFrom overload fills it.
    ''' </summary>
    Private _ShiftId As Guid
    Public Property ShiftId As Guid
        Get
            Return Me._ShiftId
        End Get
        Set(value As Guid)
            Me._ShiftId = value
        End Set
    End Property

    Private _ShiftColor As Integer
    Public Property ShiftColor As Integer
        Get
            Return Me._ShiftColor
        End Get
        Set(value As Integer)
            Me._ShiftColor = value
        End Set
    End Property

    Private _ShiftShortname As String
    Public Property ShiftShortname As String
        Get
            Return Me._ShiftShortname
        End Get
        Set(value As String)
            Me._ShiftShortname = value
        End Set
    End Property

    Private _WorkplaceId As Guid
    ''' <summary>
    ''' Set together with its four display fields by CopyFrom(Workplace).
    ''' </summary>
    Public Property WorkplaceId As Guid Implements IPlanValidationSource.WorkplaceId
        Get
            Return Me._WorkplaceId
        End Get
        Set(value As Guid)
            Me._WorkplaceId = value
        End Set
    End Property

    Private _WorkplaceColor As Integer
    Public Property WorkplaceColor As Integer
        Get
            Return Me._WorkplaceColor
        End Get
        Set(value As Integer)
            Me._WorkplaceColor = value
        End Set
    End Property

    Private _WorkplaceName As String
    Public Property WorkplaceName As String
        Get
            Return Me._WorkplaceName
        End Get
        Set(value As String)
            Me._WorkplaceName = value
        End Set
    End Property

    Private _WorkplaceShortname As String
    Public Property WorkplaceShortname As String
        Get
            Return Me._WorkplaceShortname
        End Get
        Set(value As String)
            Me._WorkplaceShortname = value
        End Set
    End Property

    Private _WorkplaceSortId As Integer
    Public Property WorkplaceSortId As Integer
        Get
            Return Me._WorkplaceSortId
        End Get
        Set(value As Integer)
            Me._WorkplaceSortId = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every instance field, including those inherited from NotifierObject,
    ''' into a new object without running any setter, so no change event is raised. Because the
    ''' fields here hold value types, nullables and strings, changing a property on the clone does
    ''' not alter the original.
    ''' </summary>
    Public Function Copy() As Plan
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' Assigns every settable property through its setter, so only From and Until can raise events,
    ''' and only when their values differ. HoursNet follows automatically from the copied Hours and
    ''' Break. Unlike Copy, this keeps the target instance and its base class state and overwrites
    ''' it in place.
    ''' </summary>
    Public Sub CopyFrom(other As Plan)

        ' A Nothing argument leaves the target completely unchanged instead of resetting it to
        ' defaults.
        If other IsNot Nothing Then
            Me.ActivityColor = other.ActivityColor
            Me.ActivityId = other.ActivityId
            Me.ActivityName = other.ActivityName
            Me.ActivityShortname = other.ActivityShortname
            Me.ActivitySortId = other.ActivitySortId
            Me.Day = other.Day
            Me.Break = other.Break
            Me.Break1From = other.Break1From
            Me.Break1Until = other.Break1Until
            Me.Break2From = other.Break2From
            Me.Break2Until = other.Break2Until
            Me.BusinessColor = other.BusinessColor
            Me.BusinessDayChange = other.BusinessDayChange
            Me.BusinessDayChangeType = other.BusinessDayChangeType
            Me.BusinessId = other.BusinessId
            Me.BusinessName = other.BusinessName
            Me.BusinessShortname = other.BusinessShortname
            Me.BusinessSortId = other.BusinessSortId
            Me.ChangedAt = other.ChangedAt
            Me.ChangedBy = other.ChangedBy
            Me.CostcenterColor = other.CostcenterColor
            Me.CostcenterId = other.CostcenterId
            Me.CostcenterName = other.CostcenterName
            Me.CostcenterSortId = other.CostcenterSortId
            Me.Costs = other.Costs
            Me.CostsModelId = other.CostsModelId
            Me.CreatedAt = other.CreatedAt
            Me.CreatorId = other.CreatorId
            Me.DayPartId = other.DayPartId
            Me.DefaultSalary = other.DefaultSalary
            Me.DepartmentColor = other.DepartmentColor
            Me.DepartmentId = other.DepartmentId
            Me.DepartmentName = other.DepartmentName
            Me.DepartmentShortname = other.DepartmentShortname
            Me.DepartmentSortId = other.DepartmentSortId
            Me.EmployeeGender = other.EmployeeGender
            Me.EmploymentCategory = other.EmploymentCategory
            Me.EmploymentCompanyId = other.EmploymentCompanyId
            Me.EmploymentCompanyName = other.EmploymentCompanyName
            Me.EmploymentCode = other.EmploymentCode
            Me.EmploymentId = other.EmploymentId
            Me.EmploymentNickname = other.EmploymentNickname
            Me.EmploymentState = other.EmploymentState
            Me.EmploymentStateNote = other.EmploymentStateNote
            Me.EventId = other.EventId
            Me.EventName = other.EventName
            ' The "From" event fires partway through the copy, so a listener reacting to it still
            ' sees the old Hours, PlanId, Until and workplace values, which are assigned later in
            ' this list.
            Me.From = other.From
            Me.HappeningId = other.HappeningId
            Me.Hours = other.Hours
            Me.PlanId = other.PlanId
            Me.Note = other.Note
            Me.PublishedAt = other.PublishedAt
            Me.PublishedBy = other.PublishedBy
            Me.ShiftId = other.ShiftId
            Me.ShiftColor = other.ShiftColor
            Me.ShiftShortname = other.ShiftShortname
            Me.Source = other.Source
            Me.SourceId = other.SourceId
            Me.State = other.State
            Me.SwitchState = other.SwitchState
            Me.TimeTypeId = other.TimeTypeId
            Me.Type = other.Type
            Me.UnmannedPlanState = other.UnmannedPlanState
            ' Until is assigned near the end, so by the time its event fires most fields, apart
            ' from the workplace group, already hold the copied values.
            Me.Until = other.Until
            Me.WorkplaceColor = other.WorkplaceColor
            Me.WorkplaceId = other.WorkplaceId
            Me.WorkplaceName = other.WorkplaceName
            Me.WorkplaceShortname = other.WorkplaceShortname
            Me.WorkplaceSortId = other.WorkplaceSortId

        End If
    End Sub

    ''' <summary>
    ''' Writes only color, id, name and sort id. BusinessShortname and both day change fields keep
    ''' the values of any earlier business. Passing a literal Nothing is ambiguous among these
    ''' overloads, so callers pass a typed variable, and Nothing in that variable is ignored.
    ''' </summary>
    Public Sub CopyFrom(business As Business)
        If business IsNot Nothing Then
            Me.BusinessColor = business.Color
            Me.BusinessId = business.BusinessUID
            Me.BusinessName = business.Name
            Me.BusinessSortId = business.SortId
        End If
    End Sub

    ''' <summary>
    ''' Replaces all five department fields at once, keeping id and display data consistent; Nothing
    ''' leaves the previous department in place.
    ''' </summary>
    Public Sub CopyFrom(department As Department)
        If department IsNot Nothing Then
            Me.DepartmentColor = department.Color
            Me.DepartmentId = department.DepartmentUID
            Me.DepartmentName = department.Name
            Me.DepartmentShortname = department.Shortname
            Me.DepartmentSortId = department.SortId
        End If
    End Sub

    ''' <summary>
    ''' Fills the same five fields as the department overload, taken from the workplace; the other
    ''' ids, including DepartmentId, are not touched.
    ''' </summary>
    Public Sub CopyFrom(workplace As Workplace)
        If workplace IsNot Nothing Then
            Me.WorkplaceColor = workplace.Color
            Me.WorkplaceId = workplace.WorkplaceUID
            Me.WorkplaceName = workplace.Name
            Me.WorkplaceShortname = workplace.Shortname
            Me.WorkplaceSortId = workplace.SortId
        End If

    End Sub

    ''' <summary>
    ''' Replaces the activity id and its four display fields; no event is raised, since none of
    ''' these setters notify.
    ''' </summary>
    Public Sub CopyFrom(activity As Activity)
        If activity IsNot Nothing Then
            Me.ActivityColor = activity.Color
            Me.ActivityId = activity.ActivityUID
            Me.ActivityName = activity.Name
            Me.ActivityShortname = activity.Shortname
            Me.ActivitySortId = activity.SortId
        End If
    End Sub

End Class
End Namespace
