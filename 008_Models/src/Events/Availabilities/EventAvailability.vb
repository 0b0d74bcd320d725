' Gives availability entries and wishes one common shape. Each converting constructor copies the
' shared employee, absence, hour-limit and wishtype fields, and sets Source to the kind of input
' it was given. Neither constructor fills MonthHours, TimeAccountSaldo, EmploymentHasPlanAtDay or
' the activity, business and workplace ids, so callers set these afterwards.
Imports HumanResourcesEnums
Imports Models.Wishes

Namespace Events.Availabilities

    Public Class EventAvailability

        Public Property Id As Guid
        Public Property Day As Date
        Public Property Note As String

        ''' <summary>
        ''' The converting constructors set which kind of input the row came from; with the
        ''' parameterless constructor it keeps the enum's zero value.
        ''' </summary>
        Public Property Source As AvailabilitySources
        Public Property EmploymentId As Guid
        Public Property EmployeeColor As Integer
        Public Property EmploymentHasPlanAtDay As Boolean
        Public Property EmployeeShortname As String
        Public Property EmployeeNickname As String
        Public Property EmploymentActivityId As Guid
        Public Property EmploymentBusinessId As Guid
        Public Property EmploymentWorkplaceId As Guid
        ''' <summary>
        ''' Neither converting constructor fills this, unlike MonthHoursMax and MonthHoursContract,
        ''' so it stays 0 until the caller sets it.
        ''' </summary>
        Public Property MonthHours As Double
        Public Property MonthHoursMax As Double
        Public Property MonthHoursContract As Double
        Public Property TimeAccountSaldo As Double
        Public Property AbsenceId As Guid?
        Public Property AbsenceReasonColor As Integer
        Public Property AbsenceReasonShortname As String
        Public Property WishtypeId As Guid
        Public Property WishtypeColor As Integer
        Public Property WishtypeInternal As WunschartEnum
        Public Property WishtypeSort As Integer

        ''' <summary>
        ''' Leaves every property at its default for callers that fill the row themselves.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies from an availability entry, whose hour limits arrive under the names
        ''' EmploymentMonthHoursContract and EmploymentMonthHoursMax.
        ''' </summary>
        Public Sub New(availability As Availability)
            With availability
                Me.AbsenceId = .AbsenceId
                Me.AbsenceReasonColor = .AbsenceReasonColor
                Me.AbsenceReasonShortname = .AbsenceReasonShortname
                Me.Day = .Day
                Me.EmployeeColor = .EmployeeColor
                Me.EmployeeNickname = .EmployeeNickname
                Me.EmployeeShortname = .EmployeeShortname
                Me.EmploymentId = .EmploymentId
                Me.Id = .Id
                Me.MonthHoursContract = .EmploymentMonthHoursContract
                Me.MonthHoursMax = .EmploymentMonthHoursMax
                Me.Note = .Note
                Me.Source = AvailabilitySources.Availability
                Me.WishtypeColor = .WishtypeColor
                Me.WishtypeId = .WishtypeId
                Me.WishtypeInternal = .WishtypeInternal
                Me.WishtypeSort = .WishtypeSort
            End With
        End Sub

        ''' <summary>
        ''' Does the same mapping for a wish, but marks Source as Wish so the two origins stay
        ''' distinguishable.
        ''' </summary>
        Public Sub New(wish As Wish)
            With wish
                Me.AbsenceId = .AbsenceId
                Me.AbsenceReasonColor = .AbsenceReasonColor
                Me.AbsenceReasonShortname = .AbsenceReasonShortname
                Me.Day = .Day
                Me.EmployeeColor = .EmployeeColor
                Me.EmployeeNickname = .EmployeeNickname
                Me.EmployeeShortname = .EmployeeShortname
                Me.EmploymentId = .EmploymentId
                Me.MonthHoursContract = .EmploymentMonthHoursContract
                Me.MonthHoursMax = .EmploymentMonthHoursMax
                Me.Note = .Note
                Me.Source = AvailabilitySources.Wish
                Me.WishtypeColor = .WishtypeColor
                Me.WishtypeId = .WishtypeId
                Me.WishtypeInternal = .WishtypeInternal
                Me.WishtypeSort = .WishtypeSort
            End With
        End Sub

    End Class

End Namespace
