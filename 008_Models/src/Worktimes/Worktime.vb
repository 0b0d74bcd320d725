' Holds one work-time entry as a flat record. Alongside its own planned, stamped and effective
' times, it carries copied employment, event, activity, business, cost-center, department, shift
' and workplace values. Three time layers sit side by side: Plan*, Stamped* and the effective
' WorkStart/WorkEnd/Break/WorkedHours, and WorkedHoursNet is derived from the effective layer.
' Copy gives a shallow clone. The CopyFrom overloads either refresh one assignment group from an
' Assignment object or overwrite most fields from another Worktime.
Imports ExtensionMethods
Imports HumanResourcesEnums
Namespace Worktimes
Public Class Worktime
    Public Property Id As Guid
    Public Property ParentId As Guid
    Public Property ChangedAt As Date
    Public Property ChangedById As Guid
    Public Property CostsFactor As Double
    Public Property CreatedAt As Date
    Public Property CreatedById As Guid
    Public Property Day As Date
    Public Property IsBreak As Boolean
    Public Property IsDeleted As Boolean
    Public Property BreakType As EPausenberücksichtigung
    Public Property WorktimeType As ADREinsatztyp
    Public Property EmploymentState As ZeitenMitarbeiterAktion
    Public Property Note As String
    Public Property State As ZeitenStatusEinsatz

    Public Property EmploymentId As Guid
    Public Property EmploymentCategory As MitarbeiterKategorie
    ''' <summary>
    ''' A byte array is a reference type, so Copy and CopyFrom(other) leave both instances pointing
    ''' at the same photo bytes; changing those bytes through one instance shows in the other.
    ''' </summary>
    Public Property EmploymentFoto As Byte()
    Public Property EmploymentGender As Boolean
    Public Property EmploymentNickname As String
    Public Property EmploymentStampModelId As Guid
    Public Property EmployeeId As Integer
    Public Property EmploymentSortGroup As Integer
    Public Property EmploymentSortGroupName As String
    Public Property EmploymentPrefix As String
    Public Property EmploymentCompanyId As Guid
    Public Property EmploymentCompanyName As String

    ''' <summary>
    ''' Nothing here means the entry has no event; EventName is a plain String and is not tied to
    ''' this value by any code shown.
    ''' </summary>
    Public Property EventId As Guid?
    Public Property EventName As String

    ''' <summary>
    ''' PlanId, PlanStart, PlanEnd and PlanState can be Nothing. PlanBreak and PlanHours are plain
    ''' Doubles, so they read as 0 rather than Nothing when there is no plan.
    ''' </summary>
    Public Property PlanId As Guid?
    Public Property PlanStart As Date?
    Public Property PlanEnd As Date?
    Public Property PlanBreak As Double
    Public Property PlanHours As Double
    Public Property PlanNote As String
    Public Property PlanState As PlanStatus?

    ''' <summary>
    ''' WorkEnd is nullable while WorkStart is not, so an entry can have a start with no end yet.
    ''' Code reading it must handle Nothing.
    ''' </summary>
    Public Property WorkEnd As Date?
    Public Property WorkStart As Date
    Public Property Break As Double
    ''' <summary>
    ''' Kept apart from Break; WorkedHoursNet does not subtract this value.
    ''' </summary>
    Public Property WorktimeDependentBreak As Double
    Public Property WorkedHours As Double

    ''' <summary>
    ''' Subtracts only Break from the stored WorkedHours and does not recompute anything from
    ''' WorkStart/WorkEnd. For example, WorkedHours 8.5 and Break 0.5 give 8.0. A Break larger than
    ''' WorkedHours yields a negative result.
    ''' </summary>
    ReadOnly Property WorkedHoursNet As Double
        Get
            Return WorkedHours - Me.Break
        End Get
    End Property

    ''' <summary>
    ''' Stamped values mirror the effective Work* fields. Nothing in this class copies them into or
    ''' out of WorkStart/WorkEnd.
    ''' </summary>
    Public Property StampedStart As Date
    Public Property StampedEnd As Date?
    Public Property StampedBreak As Double
    Public Property StampedHours As Double

    Public Property ActivityId As Guid
    Public Property ActivityColor As Integer
    Public Property ActivityName As String
    Public Property ActivityShortname As String
    Public Property ActivitySortId As Integer

    Public Property BusinessId As Guid
    Public Property BusinessColor As Integer
    Public Property BusinessName As String
    Public Property BusinessShortname As String
    Public Property BusinessSortId As Integer
    Public Property BusinessDayChangeType As Tageswechseltypen
    Public Property BusinessDayChange As TimeSpan
    Public Property BusinessStreet As String
    Public Property BusinessPostcode As String
    Public Property BusinessCity As String

    Public Property CostcenterId As Guid
    Public Property CostcenterColor As Integer
    Public Property CostcenterName As String
    Public Property CostcenterSortId As Integer

    Public Property DepartmentId As Guid
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentShortname As String
    Public Property DepartmentSortId As Integer

    Public Property ShiftId As Guid?
    Public Property ShiftColor As Integer
    Public Property ShiftShortname As String

    Public Property WorkplaceId As Guid
    Public Property WorkplaceColor As Integer
    Public Property WorkplaceName As String
    Public Property WorkplaceShortname As String
    Public Property WorkplaceSortId As Integer

    ''' <summary>
    ''' MemberwiseClone copies every field value, so nullable and value fields are independent in
    ''' the clone. EmploymentFoto still refers to the same array.
    ''' </summary>
    Function Copy() As Worktime
        Return DirectCast(Me.MemberwiseClone(), Worktime)
    End Function

    ''' <summary>
    ''' Sets only the five Activity* fields, taking the id from ActivityUID. All other fields are
    ''' left untouched.
    ''' </summary>
    Sub CopyFrom(activity As Assignment.Activity)
        ActivityColor = activity.Color
        ActivityId = activity.ActivityUID
        ActivityName = activity.Name
        ActivityShortname = activity.Shortname
        ActivitySortId = activity.SortId
    End Sub

    ''' <summary>
    ''' Sets the business identity, display and day-change fields. BusinessStreet, BusinessPostcode
    ''' and BusinessCity keep their current values.
    ''' </summary>
    Sub CopyFrom(business As Assignment.Business)
        BusinessColor = business.Color
        BusinessDayChange = business.DayChangeTime
        BusinessDayChangeType = business.DayChangeType
        BusinessId = business.BusinessUID
        BusinessName = business.Name
        BusinessShortname = business.ShortName
        BusinessSortId = business.SortId
    End Sub

    ''' <summary>
    ''' Like the other group overloads, this changes only the Department* fields. Cost center and
    ''' shift have no such overload and can only change through CopyFrom(other) or direct
    ''' assignment.
    ''' </summary>
    Sub CopyFrom(department As Assignment.Department)
        DepartmentColor = department.Color
        DepartmentId = department.DepartmentUID
        DepartmentName = department.Name
        DepartmentShortname = department.Shortname
        DepartmentSortId = department.SortId
    End Sub

    ''' <summary>
    ''' Sets only the five Workplace* fields, taking the id from WorkplaceUID.
    ''' </summary>
    Sub CopyFrom(workplace As Assignment.Workplace)
        WorkplaceColor = workplace.Color
        WorkplaceId = workplace.WorkplaceUID
        WorkplaceName = workplace.Name
        WorkplaceShortname = workplace.Shortname
        WorkplaceSortId = workplace.SortId
    End Sub

    ''' <summary>
    ''' Overwrites Id and ParentId too, so afterwards this instance carries the same identity as
    ''' other. EmploymentSortGroup, EmploymentSortGroupName, EmploymentPrefix, PlanState,
    ''' BusinessStreet, BusinessPostcode and BusinessCity are not assigned here and keep this
    ''' instance's values.
    ''' </summary>
    Sub CopyFrom(other As Worktime)
        ActivityColor = other.ActivityColor
        ActivityId = other.ActivityId
        ActivityName = other.ActivityName
        ActivityShortname = other.ActivityShortname
        ActivitySortId = other.ActivitySortId
        Break = other.Break
        BreakType = other.BreakType
        BusinessColor = other.BusinessColor
        BusinessDayChange = other.BusinessDayChange
        BusinessDayChangeType = other.BusinessDayChangeType
        BusinessId = other.BusinessId
        BusinessName = other.BusinessName
        BusinessShortname = other.BusinessShortname
        BusinessSortId = other.BusinessSortId
        ChangedAt = other.ChangedAt
        ChangedById = other.ChangedById
        CostcenterColor = other.CostcenterColor
        CostcenterId = other.CostcenterId
        CostcenterName = other.CostcenterName
        CostcenterSortId = other.CostcenterSortId
        CostsFactor = other.CostsFactor
        CreatedAt = other.CreatedAt
        CreatedById = other.CreatedById
        Day = other.Day
        DepartmentColor = other.DepartmentColor
        DepartmentId = other.DepartmentId
        DepartmentName = other.DepartmentName
        DepartmentShortname = other.DepartmentShortname
        DepartmentSortId = other.DepartmentSortId
        EmployeeId = other.EmployeeId
        EmploymentCategory = other.EmploymentCategory
        EmploymentCompanyId = other.EmploymentCompanyId
        EmploymentCompanyName = other.EmploymentCompanyName
        EmploymentFoto = other.EmploymentFoto
        EmploymentGender = other.EmploymentGender
        EmploymentId = other.EmploymentId
        EmploymentNickname = other.EmploymentNickname
        EmploymentStampModelId = other.EmploymentStampModelId
        EmploymentState = other.EmploymentState
        EventId = other.EventId
        EventName = other.EventName
        Id = other.Id
        IsBreak = other.IsBreak
        IsDeleted = other.IsDeleted
        Note = other.Note
        ParentId = other.ParentId
        PlanBreak = other.PlanBreak
        PlanEnd = other.PlanEnd
        PlanHours = other.PlanHours
        PlanId = other.PlanId
        PlanNote = other.PlanNote
        PlanStart = other.PlanStart
        ShiftColor = other.ShiftColor
        ShiftId = other.ShiftId
        ShiftShortname = other.ShiftShortname
        StampedBreak = other.StampedBreak
        StampedEnd = other.StampedEnd
        StampedHours = other.StampedHours
        StampedStart = other.StampedStart
        State = other.State
        WorkedHours = other.WorkedHours
        WorkEnd = other.WorkEnd
        WorkplaceColor = other.WorkplaceColor
        WorkplaceId = other.WorkplaceId
        WorkplaceName = other.WorkplaceName
        WorkplaceShortname = other.WorkplaceShortname
        WorkplaceSortId = other.WorkplaceSortId
        WorkStart = other.WorkStart
        WorktimeDependentBreak = other.WorktimeDependentBreak
        WorktimeType = other.WorktimeType
    End Sub
End Class
End Namespace
