' Holds one employee's data for a single day: the planned shift, any absence or holiday, the
' stamped time, and the edited work time with its net hours, costs and wage. These derived values
' are cached in fields rather than computed on read. Editing start, end, break or worked hours
' recalculates net hours, costs and wage at once and raises WorktimeDataChanged with the
' property's name. Rate setters recalculate only their own total and raise nothing. SetValues and
' DeleteTimeData write most backing fields directly, so those writes neither trigger recalculation
' nor raise the event.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports ViewModels.Base

Namespace Employees.MonthsSummary
    Public Class DaySummary
        ''' <summary>
        ''' Raised only by the setters of IsDeleted, Note, WorkBreak, WorkedHours, WorkEnd and
        ''' WorkStart, and only when the value really changes.
        ''' </summary>
        Public Event WorktimeDataChanged(sender As DaySummary, propertyName As String)

        ''' <summary>
        ''' CallerMemberName fills in the calling setter's name, so a WorkBreak edit reports
        ''' "WorkBreak" without passing it explicitly.
        ''' </summary>
        Protected Sub OnWorktimeDataChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent WorktimeDataChanged(Me, propertyName)
        End Sub

        Public Property Day As DateTime
        Public Property BusinessName As String
        Public Property WorklaceUID As Guid
        Public Property WorkplaceName As String
        Public Property ActivityUID As Guid
        Public Property ActivityName As String
        Public Property AbsenceUID As Guid?
        Public Property AbsenceHours As Double
        Public Property AbsenceReasonColor As Integer
        Public Property AbsenceReason As String
        Public Property AbsenceState As FehlzeitenStatus

        Public Property HolidayUID As Guid?
        Public Property HolidayName As String
        Public Property HolidayColor As Integer

        Public Property PlanUID As Guid?
        Public Property PlanBreak As Double
        Public Property PlanCostsFactor As Double

        ''' <summary>
        ''' Computed on every read, unlike Costs; e.g. 7.5 net planned hours times a factor of 20
        ''' gives 150.
        ''' </summary>
        ReadOnly Property PlanCosts As Double
            Get
                Return PlanHoursNetto * PlanCostsFactor
            End Get
        End Property

        Public Property PlanEnd As DateTime?
        Public Property PlanHours As Double
        Public Property PlanHoursNetto As Double
        Public Property PlanStart As DateTime?
        Public Property PlanNote As String
        Public Property PlanWageFactor As Double

        ReadOnly Property PlanWage As Double
            Get
                Return PlanWageFactor * PlanHoursNetto
            End Get
        End Property
        ''' <summary>
        ''' Defaults to an empty array so callers can enumerate it without checking for Nothing.
        ''' </summary>
        Public Property CorrectionIds As IEnumerable(Of Guid) = {}

        Public Property TimeUID As Guid?

#Region "Zugehörige Stempelzeit"
        Private _isDeleted As Boolean
        Public Property IsDeleted As Boolean
            Get
                Return _isDeleted
            End Get
            Set(value As Boolean)
                If (_isDeleted <> value) Then
                    _isDeleted = value
                    OnWorktimeDataChanged()
                End If
            End Set
        End Property
        Private _note As String
        Public Property Note As String
            Get
                Return _note
            End Get
            Set(value As String)
                If (Not String.Equals(_note, value)) Then
                    _note = value
                    OnWorktimeDataChanged()
                End If
            End Set
        End Property
        Public Property PerformancesCount As Integer
        Public Property TimeEmploymentState As ZeitenMitarbeiterAktion
        Public Property TimeState As ZeitenStatusEinsatz

        ''' <summary>
        ''' Uses the edited net hours, not the stamped ones; e.g. 6 worked plus 2 absence minus 8
        ''' required gives 0.
        ''' </summary>
        ReadOnly Property TimeDifference As Double
            Get
                Return WorkedHoursNetto + AbsenceHours - RequiredHours
            End Get
        End Property
        Public Property StampedBreak As Double
        Public Property StampedEnd As DateTime?
        Public Property StampedHours As Double
        Public Property StampedHoursNetto As Double
        Public Property StampedStart As DateTime?
#End Region

#Region "Bearbeitete Zeit"
        Private _workBreak As Double
        Public Property WorkBreak As Double
            Get
                Return _workBreak
            End Get
            Set(value As Double)
                ' Net hours, costs and wage are cached, so every edit recomputes all three; e.g. 8
                ' worked hours with a 0.5 break and hourly costs of 20 gives 7.5 net and 150
                ' costs.
                If (_workBreak <> value) Then
                    _workBreak = value
                    _workedHoursNetto = _workedHours - _workBreak
                    _costs = _hourlyCosts * _workedHoursNetto
                    _wage = _hourlyWage * _workedHoursNetto
                    OnWorktimeDataChanged()
                End If
            End Set
        End Property
        Private _workedHours As Double
        Public Property WorkedHours As Double
            Get
                Return _workedHours
            End Get
            Set(value As Double)
                If (_workedHours <> value) Then
                    _workedHours = value
                    _workedHoursNetto = _workedHours - _workBreak
                    _costs = _hourlyCosts * _workedHoursNetto
                    _wage = _hourlyWage * _workedHoursNetto
                    OnWorktimeDataChanged()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Has no setter; only the edit setters, SetValues and DeleteTimeData write it, and they
        ''' keep it equal to worked hours minus break.
        ''' </summary>
        Private _workedHoursNetto As Double
        ReadOnly Property WorkedHoursNetto As Double
            Get
                Return _workedHoursNetto
            End Get
        End Property

        Private _workEnd As DateTime?
        Public Property WorkEnd As DateTime?
            Get
                Return _workEnd
            End Get
            Set(value As DateTime?)
                ' IsDifferent counts a change between Nothing and a value as a change, so clearing
                ' the end also resets the hours.
                If (IsDifferent(_workEnd, value)) Then
                    _workEnd = value
                    ' Worked hours come from the span only when both ends are set; otherwise they
                    ' become 0, replacing any value set through WorkedHours. E.g. 08:00 to 16:30
                    ' gives 8.5.
                    _workedHours = If(value.HasValue AndAlso _workStart.HasValue,
                        (value.Value - _workStart.Value).TotalHours,
                        0)
                    _workedHoursNetto = _workedHours - _workBreak
                    _costs = _hourlyCosts * _workedHoursNetto
                    _wage = _hourlyWage * _workedHoursNetto
                    OnWorktimeDataChanged()
                End If
            End Set
        End Property
        Private _workStart As DateTime?
        Public Property WorkStart As DateTime?
            Get
                Return _workStart
            End Get
            Set(value As DateTime?)
                If (IsDifferent(_workStart, value)) Then
                    _workStart = value
                    ' Follows the same rule as WorkEnd; an end earlier than the start yields
                    ' negative hours.
                    _workedHours = If(value.HasValue AndAlso _workEnd.HasValue,
                        (_workEnd.Value - _workStart.Value).TotalHours,
                        0)
                    _workedHoursNetto = _workedHours - _workBreak
                    _costs = _hourlyCosts * _workedHoursNetto
                    _wage = _hourlyWage * _workedHoursNetto
                    OnWorktimeDataChanged()
                End If
            End Set
        End Property
#End Region

        Public Property RequiredHours As Double

        Private _hourlyWage As Double
        Public Property HourlyWage As Double
            Get
                Return _hourlyWage
            End Get
            Set(value As Double)
                ' Only the wage is recomputed, and no event is raised, so WorktimeDataChanged
                ' listeners do not learn of rate changes.
                If _hourlyWage <> value Then
                    _hourlyWage = value
                    _wage = _hourlyWage * _workedHoursNetto
                End If
            End Set
        End Property
        Private _wage As Double
        Public ReadOnly Property Wage As Double
            Get
                Return _wage
            End Get
        End Property
        Private _hourlyCosts As Double
        Public Property HourlyCosts As Double
            Get
                Return _hourlyCosts
            End Get
            Set(value As Double)
                If _hourlyCosts <> value Then
                    _hourlyCosts = value
                    _costs = value * _workedHoursNetto
                End If
            End Set
        End Property
        Private _costs As Double
        Public ReadOnly Property Costs As Double
            Get
                Return _costs
            End Get
        End Property

        ''' <summary>
        ''' Two Nothing values count as equal, exactly one Nothing counts as different, and
        ''' otherwise the dates are compared.
        ''' </summary>
        Protected Function IsDifferent(current As DateTime?, newValue As DateTime?) As Boolean
            If current.HasValue OrElse newValue.HasValue Then
                If Not (current.HasValue) OrElse Not (newValue.HasValue) Then
                    Return True
                End If
                Return Not (current.Value = newValue.Value)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns silently when given Nothing. Net hours are taken from the model's WorkedHours
        ''' minus Break, not recalculated from start and end.
        ''' </summary>
        Public Sub SetValues(time As Models.Employees.Worktime)
            If time Is Nothing Then
                Return
            End If

            With time
                ActivityName = .ActivityShortname
                BusinessName = .BusinessShortname
                ' This setter computes costs with the old net hours; the direct assignments below
                ' overwrite that once the new net hours are loaded.
                HourlyCosts = .CostsFactor
                HourlyWage = .WageFactor
                ' IsDeleted and Note go through their setters and may raise WorktimeDataChanged
                ' while the load is still in progress.
                IsDeleted = .IsDeleted
                Note = .Note
                PerformancesCount = .PerformancesCount
                TimeEmploymentState = .EmploymentState
                TimeState = .State
                TimeUID = .TimeUID
                ' Writing the fields directly avoids a recalculation and event per property while
                ' the values are only partly loaded.
                _workBreak = .Break
                _workedHours = .WorkedHours
                _workedHoursNetto = .WorkedHours - .Break
                _workEnd = .WorkEnd
                WorkplaceName = .WorkplaceShortname
                _workStart = .WorkStart
                _hourlyCosts = .CostsFactor
                _costs = _workedHoursNetto * _hourlyCosts
                _hourlyWage = .WageFactor
                _wage = _hourlyWage * _workedHoursNetto
            End With
        End Sub

        ''' <summary>
        ''' Decided by the weekday of Day alone; holidays are kept apart in HolidayUID.
        ''' </summary>
        Public Function IsWeekendDay() As Boolean
            Select Case Day.DayOfWeek
                Case DayOfWeek.Saturday, DayOfWeek.Sunday
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The setters run first, so IsDeleted and Note may raise the event; the edited time is
        ''' then zeroed through its fields, without events. Stamped and plan values stay as they
        ''' are.
        ''' </summary>
        Public Sub DeleteTimeData()
            HourlyCosts = 0
            HourlyWage = 0
            IsDeleted = True
            Note = String.Empty
            TimeUID = Nothing
            _workBreak = 0
            _workedHours = 0
            _workedHoursNetto = 0
            _workEnd = Nothing
            _workStart = Nothing
            _hourlyCosts = 0
            ' Both products are 0 because every factor was just zeroed.
            _costs = _workedHoursNetto * _hourlyCosts
            _hourlyWage = 0
            _wage = _hourlyWage * _workedHoursNetto
        End Sub
    End Class
End Namespace
