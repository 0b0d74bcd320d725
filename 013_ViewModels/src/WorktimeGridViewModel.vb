' Wraps one grid row of time tracking data: a Worktime, an optional Absence and an optional
' CorrectionRequest, plus header values such as the day, employee picture and nickname, and
' business, department and workplace names and colors. The header values are stored as delegates,
' so each property read re-runs the closure built by one of the three Shared factories and
' reflects the source object's current state. Editable properties write straight into the wrapped
' Worktime or CorrectionRequest and then raise PropertyChanged under their own name. Reads fall
' back to Nothing, 0 or -1 when a source is absent.
Imports HumanResourcesEnums
Imports Models.Employees
Imports Models.Worktimes
Imports Models.Worktimes.CorrectionRequests
Imports Worktime = Models.Worktimes.Worktime

Public Class WorktimeGridViewModel
    Inherits ViewModelBase

#Region "Worktime.Employment"
    ''' <summary>
    ''' The delegate is Nothing only after the parameterless constructor or when a caller passes
    ''' Nothing. In that case Day returns Date.Now, evaluated again on every read, so two reads can
    ''' differ.
    ''' </summary>
    Private _day As Func(Of Date)
    Public ReadOnly Property Day As Date
        Get
            Return If(_day?.Invoke(), Date.Now)
        End Get
    End Property


    Private _employmentFoto As Func(Of Byte())
    Public ReadOnly Property EmploymentFoto As Byte()
        Get
            Return _employmentFoto?.Invoke()
        End Get
    End Property


    Private _employmentNickname As Func(Of String)
    Public ReadOnly Property EmploymentNickname As String
        Get
            Return _employmentNickname?.Invoke()
        End Get
    End Property


    Private _employeeId As Func(Of Integer)
    Public ReadOnly Property EmployeeId As Integer
        Get
            ' Without a delegate, EmployeeId reads 0.
            Return If(_employeeId?.Invoke(), 0)
        End Get
    End Property


    Private _businessName As Func(Of String)
    Public ReadOnly Property BusinessName As String
        Get
            Return _businessName?.Invoke()
        End Get
    End Property


    Private _businessShortname As Func(Of String)
    Public ReadOnly Property BusinessShortname As String
        Get
            Return _businessShortname?.Invoke()
        End Get
    End Property


    Private _businessColor As Func(Of Integer)
    Public ReadOnly Property BusinessColor As Integer
        Get
            ' -1 is the "no color" value for every color property in this class, including
            ' AbsenceReasonColor.
            Return If(_businessColor?.Invoke(), -1)
        End Get
    End Property


    Private _departmentName As Func(Of String)
    Public ReadOnly Property DepartmentName As String
        Get
            Return _departmentName?.Invoke()
        End Get
    End Property


    Private _departmentShortname As Func(Of String)
    Public ReadOnly Property DepartmentShortname As String
        Get
            Return _departmentShortname?.Invoke()
        End Get
    End Property


    Private _departmentColor As Func(Of Integer)
    Public ReadOnly Property DepartmentColor As Integer
        Get
            Return If(_departmentColor?.Invoke(), -1)
        End Get
    End Property


    Private _workplaceName As Func(Of String)
    Public ReadOnly Property WorkplaceName As String
        Get
            Return _workplaceName?.Invoke()
        End Get
    End Property


    Private _workplaceShortname As Func(Of String)
    Public ReadOnly Property WorkplaceShortname As String
        Get
            Return _workplaceShortname?.Invoke()
        End Get
    End Property


    Private _workplaceColor As Func(Of Integer)
    Public ReadOnly Property WorkplaceColor As Integer
        Get
            Return If(_workplaceColor?.Invoke(), -1)
        End Get
    End Property


    Private _activityName As Func(Of String)
    Public ReadOnly Property ActivityName As String
        Get
            Return _activityName?.Invoke()
        End Get
    End Property


    Private _eventName As Func(Of String)
    Public ReadOnly Property EventName As String
        Get
            Return _eventName?.Invoke()
        End Get
    End Property


    ''' <summary>
    ''' Picks the row's sort key by completeness. A full stamped pair wins, then a full worked pair,
    ''' then Day. For example, stamped 08:05 to 16:00 sorts by 08:05 even when WorkStart is 08:00.
    ''' With only StampedStart set, the method falls through to the work times.
    ''' </summary>
    Public ReadOnly Property SortDay As Date
        Get
            Return If(StampedStart IsNot Nothing AndAlso StampedEnd IsNot Nothing, StampedStart,
                      If(WorkStart IsNot Nothing AndAlso WorkEnd IsNot Nothing, WorkStart, Day))
        End Get
    End Property

#End Region

#Region "Worktime.Absence"
    Private _absence As Absence
    Public ReadOnly Property Absence As Absence
        Get
            Return _absence
        End Get
    End Property

    Public ReadOnly Property HasAbsence As Boolean
        Get
            Return _absence IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property AbsenceReasonColor As Integer
        Get
            ' -1 when there is no absence, matching the color fallback of the header properties.
            Return If(_absence?.ReasonColor, -1)
        End Get
    End Property

    Public ReadOnly Property AbsenceReasonShortname As String
        Get
            Return _absence?.ReasonShortname
        End Get
    End Property
#End Region

#Region "Worktime.Daily"
    Private _worktime As Worktime
    Public ReadOnly Property Worktime As Worktime
        Get
            Return _worktime
        End Get
    End Property

    Public ReadOnly Property HasWorktime As Boolean
        Get
            Return _worktime IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property HasPlan As Boolean
        Get
            ' True only when a worktime exists and its PlanId is set.
            Return If(_worktime?.PlanId IsNot Nothing, True, False)
        End Get
    End Property

    Public Property EmploymentState As ZeitenMitarbeiterAktion?
        Get
            Return _worktime?.EmploymentState
        End Get
        Set(value As ZeitenMitarbeiterAktion?)
            ' Without a worktime the setter does nothing. Assigning Nothing also leaves the stored
            ' state untouched, because the inequality is then Nothing.
            If HasWorktime AndAlso _worktime.EmploymentState <> value Then
                _worktime.EmploymentState = value.Value
                OnWorktimeChanged()
            End If
        End Set
    End Property

    Public Property Note As String
        Get
            Return _worktime?.Note
        End Get
        Set(value As String)
            ' GetCuttedString runs before the comparison, so the equality check and the stored
            ' note both use the returned value, not the raw input.
            value = GetCuttedString(value, 255)

            If HasWorktime AndAlso Not String.Equals(_worktime.Note, value) Then
                _worktime.Note = value
                OnWorktimeChanged()
            End If
        End Set
    End Property

    Public Property State As ZeitenStatusEinsatz?
        Get
            Return _worktime?.State
        End Get
        Set(value As ZeitenStatusEinsatz?)
            If HasWorktime AndAlso _worktime.State <> value Then
                _worktime.State = value.Value
                OnWorktimeChanged()
            End If
        End Set
    End Property
#End Region

#Region "Worktime.Working"
    Public ReadOnly Property PlanStart As Date?
        Get
            Return _worktime?.PlanStart
        End Get
    End Property

    Public ReadOnly Property PlanEnd As Date?
        Get
            Return _worktime?.PlanEnd
        End Get
    End Property

    Public ReadOnly Property PlanHours As Double
        Get
            Return If(_worktime?.PlanHours, 0)
        End Get
    End Property

    Public ReadOnly Property PlanBreak As Double
        Get
            Return If(_worktime?.PlanBreak, 0)
        End Get
    End Property

    Public ReadOnly Property PlanHoursNet As Double
        Get
            ' Both parts default to 0, so without a worktime this is 0. With PlanHours 8 and
            ' PlanBreak 0.5 it is 7.5.
            Return PlanHours - PlanBreak
        End Get
    End Property

    Public ReadOnly Property PlanState As PlanStatus?
        Get
            Return _worktime?.PlanState
        End Get
    End Property


    Public Property WorkStart As Date?
        Get
            Return _worktime?.WorkStart
        End Get
        Set(value As Date?)
            ' Nothing is ignored here, so the start can never be cleared through this setter.
            ' WorkEnd below does accept Nothing and clears the end.
            If HasWorktime AndAlso value IsNot Nothing AndAlso
               Not Equals(_worktime.WorkStart, value) Then
                _worktime.WorkStart = value.Value
                OnWorktimeChanged()
            End If
        End Set
    End Property

    Public Property WorkEnd As Date?
        Get
            Return _worktime?.WorkEnd
        End Get
        Set(value As Date?)
            ' Equals compares the two nullable dates as objects, so Nothing versus a set end
            ' counts as a change and is written through.
            If HasWorktime AndAlso Not Equals(_worktime.WorkEnd, value) Then
                _worktime.WorkEnd = value
                OnWorktimeChanged()
            End If
        End Set
    End Property

    Public Property Break As Double
        Get
            Return If(_worktime?.Break, 0)
        End Get
        Set(value As Double)
            ' The raw value is compared before it is normalised, but the stored value is the
            ' absolute value rounded to two places. For example, -0.504 is stored as 0.5. Every
            ' accepted change also resets BreakType to Alle.
            If HasWorktime AndAlso Not Equals(_worktime.Break, value) Then
                _worktime.Break = Math.Round(Math.Abs(value), 2)
                _worktime.BreakType = EPausenberücksichtigung.Alle
                OnWorktimeChanged()
            End If
        End Set
    End Property


    Public ReadOnly Property WorkedHours As Double
        Get
            Return If(_worktime?.WorkedHours, 0)
        End Get
    End Property

    Public ReadOnly Property WorkedHoursNet As Double
        Get
            Return If(_worktime?.WorkedHoursNet, 0)
        End Get
    End Property
#End Region

#Region "Worktime.Stamped"
    Public ReadOnly Property StampedStart As Date?
        Get
            Return _worktime?.StampedStart
        End Get
    End Property

    Public ReadOnly Property StampedEnd As Date?
        Get
            Return _worktime?.StampedEnd
        End Get
    End Property

    Public ReadOnly Property StampedHoursNet As Double
        Get
            ' Each part defaults to 0 on its own. Stamped hours 8.25 with a stamped break of 0.75
            ' give 7.5; with no stamped break they give 8.25.
            Return If(_worktime?.StampedHours, 0) - If(_worktime?.StampedBreak, 0)
        End Get
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the setter's property name, so a call from WorkStart raises the
    ''' notification for "WorkStart" only. Derived values such as WorkedHours get no notification
    ''' from here.
    ''' </summary>
    Private Sub OnWorktimeChanged(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        OnPropertyChanged(propertyName)
    End Sub
#End Region

#Region "Worktime.Correction"
    Private _correctionRequest As CorrectionRequest
    Public ReadOnly Property CorrectionRequest As CorrectionRequest
        Get
            Return _correctionRequest
        End Get
    End Property


    Public ReadOnly Property HasCorrectionRequest As Boolean
        Get
            Return _correctionRequest IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property CorrectionRequestType As CorrectionRequestType?
        Get
            Return _correctionRequest?.CorrectionType
        End Get
    End Property

    Public ReadOnly Property CorrectionRequestTypeValue As Integer
        Get
            ' The enum's integer value, or -1 when there is no correction request, so the value
            ' stays an Integer and never Nothing.
            Return If(_correctionRequest IsNot Nothing, CInt(_correctionRequest?.CorrectionType), -1)
        End Get
    End Property

    Public ReadOnly Property CorrectedFrom As Date?
        Get
            Return _correctionRequest?.From
        End Get
    End Property

    Public ReadOnly Property CorrectedUntil As Date?
        Get
            Return _correctionRequest?.Until
        End Get
    End Property

    Public ReadOnly Property CorrectedBreak As Double?
        Get
            Return _correctionRequest?.Break
        End Get
    End Property

    Public Property CorrectionState As ZeitenStatusEinsatz?
        Get
            Return _correctionRequest?.State
        End Get
        Set(value As ZeitenStatusEinsatz?)
            ' A Nothing value is skipped the same way as in State, because the comparison yields
            ' Nothing and the branch is not taken.
            If HasCorrectionRequest AndAlso _correctionRequest.State <> value Then
                _correctionRequest.State = value.Value
                OnCorrectionChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property CorrectedHoursNet As Double?
        Get
            ' Needs both bounds, otherwise it returns Nothing. A missing break counts as 0. From
            ' 08:00 until 16:30 with Break 0.5 gives 8.5 - 0.5 = 8.0. Until earlier than From
            ' yields a negative result.
            If HasCorrectionRequest AndAlso
               _correctionRequest.From IsNot Nothing AndAlso _correctionRequest.Until IsNot Nothing Then
                Dim b As Double = If(_correctionRequest?.Break, 0)
                Return _correctionRequest.Until.Value.Subtract(_correctionRequest.From.Value).TotalHours - b
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property AllPostsCount As Integer?
        Get
            ' Zero is mapped to Nothing, and so is the case with no correction request. For
            ' example, 3 returns 3, while 0 returns Nothing. UnreadPostsCount below follows the
            ' same rule.
            Return If(HasCorrectionRequest AndAlso _correctionRequest.AllPostsCount = 0, CType(Nothing, Integer?), _correctionRequest?.AllPostsCount)
        End Get
    End Property

    Public ReadOnly Property UnreadPostsCount As Integer?
        Get
            Return If(HasCorrectionRequest AndAlso _correctionRequest.UnreadPostsCount = 0, CType(Nothing, Integer?), _correctionRequest?.UnreadPostsCount)
        End Get
    End Property

    ''' <summary>
    ''' Same as OnWorktimeChanged, but used by the setters that edit the correction request. It
    ''' raises the notification under the calling property's name.
    ''' </summary>
    Private Sub OnCorrectionChanged(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        OnPropertyChanged(propertyName)
    End Sub
#End Region


#Region "Worktime.UI"
    Private _isSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            ' Notifies only on an actual change, so assigning the same value twice raises one
            ' event.
            If _isSelected <> value Then
                _isSelected = value
                OnPropertyChanged()
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Leaves every delegate and model as Nothing. All Has* properties are False, Day is Date.Now,
    ''' and the setters do nothing.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Any argument may be Nothing, and each matching property then uses its fallback. The
    ''' delegates are stored, not invoked, so the values are read later, each time a property is
    ''' read.
    ''' </summary>
    Sub New(day As Func(Of Date),
            employmentFoto As Func(Of Byte()),
            employmentNickname As Func(Of String),
            employeeId As Func(Of Integer),
            businessName As Func(Of String),
            businessShortname As Func(Of String),
            businessColor As Func(Of Integer),
            departmentName As Func(Of String),
            departmentShortname As Func(Of String),
            departmentColor As Func(Of Integer),
            workplaceName As Func(Of String),
            workplaceShortname As Func(Of String),
            workpaceColor As Func(Of Integer),
            activityName As Func(Of String),
            eventName As Func(Of String),
            worktime As Worktime,
            absence As Absence,
            correctionRequest As CorrectionRequest)
        _day = day
        _employmentFoto = employmentFoto
        _employmentNickname = employmentNickname
        _employeeId = employeeId
        _businessName = businessName
        _businessShortname = businessShortname
        _businessColor = businessColor
        _departmentName = departmentName
        _departmentShortname = departmentShortname
        _departmentColor = departmentColor
        _workplaceName = workplaceName
        _workplaceShortname = workplaceShortname
        _workplaceColor = workpaceColor
        _activityName = activityName
        _eventName = eventName
        _absence = absence
        _worktime = worktime
        _correctionRequest = correctionRequest
    End Sub

    ''' <summary>
    ''' The lambdas capture the worktime, so header properties follow later changes to that object.
    ''' A Nothing worktime yields an empty row, even when a correction request or absence is passed.
    ''' </summary>
    Public Shared Function CreateFromWorktime(worktime As Worktime, correctionRequest As CorrectionRequest, absence As Absence) As WorktimeGridViewModel
        Return If(worktime Is Nothing, New WorktimeGridViewModel(),
                  New WorktimeGridViewModel(Function() worktime.Day,
                                            Function() worktime.EmploymentFoto,
                                            Function() worktime.EmploymentNickname,
                                            Function() worktime.EmployeeId,
                                            Function() worktime.BusinessName,
                                            Function() worktime.BusinessShortname,
                                            Function() worktime.BusinessColor,
                                            Function() worktime.DepartmentName,
                                            Function() worktime.DepartmentShortname,
                                            Function() worktime.DepartmentColor,
                                            Function() worktime.WorkplaceName,
                                            Function() worktime.WorkplaceShortname,
                                            Function() worktime.WorkplaceColor,
                                            Function() worktime.ActivityName,
                                            Function() worktime.EventName,
                                            worktime, absence, correctionRequest))
    End Function


    ''' <summary>
    ''' Same as CreateFromWorktime, but absence and correction request are always Nothing, so
    ''' HasAbsence and HasCorrectionRequest are False for the row.
    ''' </summary>
    Public Shared Function CreateFromBreak(worktime As Worktime) As WorktimeGridViewModel
        Return If(worktime Is Nothing, New WorktimeGridViewModel(),
                  New WorktimeGridViewModel(Function() worktime.Day,
                                            Function() worktime.EmploymentFoto,
                                            Function() worktime.EmploymentNickname,
                                            Function() worktime.EmployeeId,
                                            Function() worktime.BusinessName,
                                            Function() worktime.BusinessShortname,
                                            Function() worktime.BusinessColor,
                                            Function() worktime.DepartmentName,
                                            Function() worktime.DepartmentShortname,
                                            Function() worktime.DepartmentColor,
                                            Function() worktime.WorkplaceName,
                                            Function() worktime.WorkplaceShortname,
                                            Function() worktime.WorkplaceColor,
                                            Function() worktime.ActivityName,
                                            Function() worktime.EventName,
                                            worktime, Nothing, Nothing))
    End Function

    ''' <summary>
    ''' Header values come from the correction request. The worktime and absence are passed along
    ''' and may be Nothing, in which case the worktime-based properties return their defaults. A
    ''' Nothing request yields an empty row, even if a worktime is given.
    ''' </summary>
    Public Shared Function CreateFromCorrectionRequest(correctionRequest As CorrectionRequest, worktime As Worktime, absence As Absence) As WorktimeGridViewModel
        Return If(correctionRequest Is Nothing, New WorktimeGridViewModel(),
                  New WorktimeGridViewModel(Function() correctionRequest.Day,
                                            Function() correctionRequest.EmploymentImage,
                                            Function() correctionRequest.EmploymentNickname,
                                            Function() correctionRequest.EmployeeId,
                                            Function() correctionRequest.BusinessName,
                                            Function() correctionRequest.BusinessShortname,
                                            Function() correctionRequest.BusinessColor,
                                            Function() correctionRequest.DepartmentName,
                                            Function() correctionRequest.DepartmentShortname,
                                            Function() correctionRequest.DepartmentColor,
                                            Function() correctionRequest.WorkplaceName,
                                            Function() correctionRequest.WorkplaceShortname,
                                            Function() correctionRequest.WorkplaceColor,
                                            Function() correctionRequest.ActivityName,
                                            Function() correctionRequest.EventName,
                                            worktime, absence, correctionRequest))
    End Function


End Class
