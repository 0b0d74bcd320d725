' Gathers what a settlement needs about one employment: employee, business, department and group
' details, plus its absences, bookings, compensations, model assignments, worktimes, settlement
' sources, wage elements, absence days and work days. Every collection starts empty, and every
' setter turns Nothing into an empty collection. Bookings, Compensations, AssignedModels and
' Worktimes keep the list handed in, SettlementSources and WageElements copy it into a list they
' own, and Absences copies only read-only or non-list input. AbsenceDays and WorkDays grow only
' through their Add methods.
Imports HumanResourcesEnums

Namespace Settlements

    Public Class Employment

        Sub New()

        End Sub

#Region "Employee Information"

        Public Property Id As Guid
        Public Property ActivityId As Guid
        Public Property Category As MitarbeiterKategorie
        Public Property CompanyCostUnitId As String
        Public Property CostcenterNumber As Integer?
        Public Property EmployeeId As Integer
        Public Property EmployeeExternalId As String
        Public Property FirstName As String
        Public Property Gender As Boolean
        Public Property GuaranteedWage As Double
        Public Property HourlyWage As Double
        Public Property IncludedOvertime As Double
        Public Property MonthlyHours As Double
        Public Property Nickname As String
        Public Property LastName As String
        Public Property WorkplaceId As Guid

#End Region

#Region "Business Information"

        Public Property BusinessId As Guid
        Public Property BusinessCostUnitId As String
        Public Property BusinessColor As Integer
        Public Property BusinessName As String
        Public Property BusinessShortname As String
        Public Property BusinessSortId As Integer

#End Region

#Region "Department Information"

        Public Property DepartmentId As Guid
        Public Property DepartmentColor As Integer
        Public Property DepartmentName As String
        Public Property DepartmentShortname As String
        Public Property DepartmentSortId As Integer

#End Region

#Region "Group Information"

        Public Property GroupId As Guid
        Public Property GroupName As String

#End Region

#Region "Absences"

        ''' <summary>
        ''' Starts as a growable List so AddAbsence works on a new object; the setter decides
        ''' whether a caller's list replaces it or is copied.
        ''' </summary>
        Private _absences As IList(Of Absence) = New List(Of Absence)

        ''' <summary>
        ''' A writable list passed in is stored as is, so later changes to it show up here. Any other
        ''' sequence is copied into a new List. Nothing is replaced by an empty List.
        ''' </summary>
        Public Property Absences As IEnumerable(Of Absence)
            Get
                Return _absences
            End Get
            Set(value As IEnumerable(Of Absence))
                If value Is Nothing Then
                    _absences = New List(Of Absence)
                Else
                    Dim list As IList(Of Absence) = TryCast(value, IList(Of Absence))
                    ' An array passes the TryCast but reports IsReadOnly, so it is copied; keeping
                    ' it would make AddAbsence throw NotSupportedException.
                    _absences = If(list IsNot Nothing AndAlso Not list.IsReadOnly, list, New List(Of Absence)(value))
                End If
            End Set
        End Property

        Public ReadOnly Property AbsencesCount As Integer
            Get
                Return Absences.Count()
            End Get
        End Property

        ''' <summary>
        ''' Adds to whatever list Absences holds, so if a caller's writable list was assigned, the
        ''' absence also appears in that caller's list.
        ''' </summary>
        Public Sub AddAbsence(absence As Absence)
            _absences.Add(absence)
        End Sub

#End Region

#Region "Bookings"

        Private _bookings As IList(Of Booking) = New List(Of Booking)

        Public Property Bookings As IList(Of Booking)
            Get
                Return _bookings
            End Get
            Set(value As IList(Of Booking))
                ' The caller's list is kept by reference; Nothing becomes an empty array, which is
                ' fixed-size, so adding through Bookings then throws NotSupportedException.
                _bookings = If(value, New Booking() {})
            End Set
        End Property

        Public ReadOnly Property BookingsCount As Integer
            Get
                Return If(Bookings Is Nothing, 0, Bookings.Count)
            End Get
        End Property

#End Region

#Region "Compensations"

        Private _compensations As IList(Of Compensation) = New List(Of Compensation)

        Public Property Compensations As IList(Of Compensation)
            Get
                Return _compensations
            End Get
            Set(value As IList(Of Compensation))
                ' Same rule as Bookings: the passed list is shared, and Nothing becomes a
                ' fixed-size empty array.
                _compensations = If(value, New Compensation() {})
            End Set
        End Property

        Public ReadOnly Property CompensationsCount As Integer
            Get
                Return _compensations.Count
            End Get
        End Property

#End Region

#Region "Assigned Models"

        Private _assignedModels As IList(Of ModelAssignment) = New List(Of ModelAssignment)

        Public Property AssignedModels As IList(Of ModelAssignment)
            Get
                Return _assignedModels
            End Get
            Set(value As IList(Of ModelAssignment))
                ' Shared by reference like Bookings; Nothing leaves a fixed-size empty array.
                _assignedModels = If(value, New ModelAssignment() {})
            End Set
        End Property

        Public ReadOnly Property AssignedModelsCount As Integer
            Get
                Return AssignedModels.Count
            End Get
        End Property

#End Region

#Region "Settlement Results"

        ''' <summary>
        ''' Never replaced, so the getter always returns this same List instance.
        ''' </summary>
        Private _settlementSources As New List(Of SettlementSource)

        Public Property SettlementSources As IList(Of SettlementSource)
            Get
                Return _settlementSources
            End Get
            Set(value As IList(Of SettlementSource))
                ' Items are copied, so later changes to the caller's list do not show here;
                ' assigning the getter's own list back clears it first and leaves it empty.
                _settlementSources.Clear()
                If value Is Nothing = False Then
                    _settlementSources.AddRange(value)
                End If
            End Set
        End Property

#End Region

#Region "Worktimes"

        Private _worktimes As IList(Of Worktime) = New List(Of Worktime)

        Public Property Worktimes As IList(Of Worktime)
            Get
                Return _worktimes
            End Get
            Set(value As IList(Of Worktime))
                ' Follows the Bookings rule: the list is shared and Nothing becomes a fixed-size
                ' empty array.
                _worktimes = If(value, New Worktime() {})
            End Set
        End Property

        Public ReadOnly Property WorktimesCount As Integer
            Get
                Return Worktimes.Count
            End Get
        End Property

#End Region

#Region "Absence Days"

        ''' <summary>
        ''' Exposed only as IEnumerable and filled through AddAbsenceDay; entries keep insertion
        ''' order and duplicates stay.
        ''' </summary>
        Private _absenceDays As New List(Of AbsenceDayInformation)

        Public ReadOnly Property AbsenceDays As IEnumerable(Of AbsenceDayInformation)
            Get
                Return _absenceDays
            End Get
        End Property

        Public Sub AddAbsenceDay(day As AbsenceDayInformation)
            _absenceDays.Add(day)
        End Sub

#End Region

#Region "Wage Elements"

        Private _wageElements As New List(Of WageElement)

        Public Property WageElements As IList(Of WageElement)
            Get
                Return _wageElements
            End Get
            Set(value As IList(Of WageElement))
                ' Copies like SettlementSources, so assigning WageElements to itself empties it.
                _wageElements.Clear()

                If value IsNot Nothing Then
                    _wageElements.AddRange(value)
                End If
            End Set
        End Property

        Public Sub AddWageElement(element As WageElement)
            _wageElements.Add(element)
        End Sub

#End Region

#Region "WorkDays"

        ''' <summary>
        ''' A HashSet, so adding the same Date twice keeps one entry; Dates compare with their time,
        ''' so 8:00 and 0:00 on one day are two entries, and enumeration order is not guaranteed.
        ''' </summary>
        Private _workdays As New HashSet(Of Date)

        Public ReadOnly Property WorkDays As IEnumerable(Of Date)
            Get
                Return _workdays
            End Get
        End Property

        Public Sub AddWorkDay(day As Date)
            _workdays.Add(day)
        End Sub

#End Region

    End Class

End Namespace
