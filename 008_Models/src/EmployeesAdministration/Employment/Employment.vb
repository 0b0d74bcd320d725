' Holds one employment of an employee: its identifiers, display names of linked records, dates,
' limits, sort keys and export keys, nearly all as plain auto-properties. Only two read-only
' properties compute anything, and both recompute on every read. Active is derived from Status.
' Duration picks either the TestPiece dates or the employment dates and turns them into text
' through the shared GetDuration helper.
Imports HumanResourcesEnums
Imports ExtensionMethods
Imports System.Text

Namespace EmployeesAdministration.Employment

''' <summary>
''' No property validates its input, so any mix of Status and dates can be stored; Active and
''' Duration simply read whatever values are present.
''' </summary>
Public Class Employment
    Public Property EmploymentUID As Guid
    Public Property EmployeeUID As Guid
    Public Property Employee As String
    Public Property Title As String
    Public Property Id As Integer
    ''' <summary>
    ''' Both Active and Duration read this value, so changing the status can change which date pair
    ''' Duration shows.
    ''' </summary>
    Public Property Status As Beschäftigungsstatus
    Public Property EmploymentBegin As Date?
    Public Property EmploymentEnd As Date?
    ''' <summary>
    ''' TestPieceBegin and TestPieceEnd are the pair Duration shows while Status is Probezeit, or
    ''' when neither employment date is set.
    ''' </summary>
    Public Property TestPieceBegin As Date?
    Public Property TestPieceEnd As Date?
    Public ReadOnly Property Active() As Boolean
        Get
            ' True only for Beschäftigungsstatus.aktiv and Beschäftigungsstatus.Probezeit; every
            ' other status gives False. Or evaluates both comparisons, which costs nothing for two
            ' enum checks.
            Return Me.Status = Beschäftigungsstatus.aktiv Or Me.Status = Beschäftigungsstatus.Probezeit
        End Get
    End Property
    Public ReadOnly Property Duration() As String
        Get
            ' The TestPiece dates are used in two cases: the status is Probezeit, or both
            ' employment dates are Nothing. If exactly one employment date is set and the status
            ' is not Probezeit, the employment branch is taken and yields a single date with no
            ' dash.
            If Me.Status = Beschäftigungsstatus.Probezeit OrElse (Not Me.EmploymentBegin.HasValue And Not Me.EmploymentEnd.HasValue) Then
                Return GetDuration(Me.TestPieceBegin, Me.TestPieceEnd)
            Else
                Return GetDuration(Me.EmploymentBegin, Me.EmploymentEnd)
            End If
        End Get
    End Property

    Public Property CalculationModelUID As Guid
    Public Property SettlementFirmUID As Guid
    Public Property SettlementFirm As String
    Public Property CostCenterUID As Guid
    Public Property CostCenter As String
    Public Property EmployeeGroupUID As Guid
    Public Property EmployeeGroup As String
    Public Property TaxDataUID As Guid?
    Public Property SocialInsuranceDataUID As Guid?
    Public Property Note As String
    Public Property SortPrefix As String
    Public Property SortId As Integer
    Public Property BossUID As Guid?
    Public Property Boss As String
    Public Property Position As String
    Public Property InstructorUID1 As Guid?
    Public Property Instructor1 As String
    Public Property InstructorUID2 As Guid?
    Public Property Instructor2 As String
    Public Property JudgeUID1 As Guid?
    Public Property Judge1 As String
    Public Property JudgeUID2 As Guid?
    Public Property Judge2 As String
    Public Property StampmodelUID As Guid
    Public Property Stampmodel As String
    Public Property ExportLohnManagerEmployeeId As String
    Public Property ExportLohnManagerEmploymentId As String
    Public Property ExportDatev As String
    Public Property ExportServiceNumber As String
    Public Property StopLightHoursMinus2 As Double
    Public Property StopLightHoursMinus1 As Double
    Public Property StopLightHoursPlus1 As Double
    Public Property StopLightHoursPlus2 As Double
    Public Property TimeAccountType As Zeitkontoart
    Public Property ShowInAushangManager As Boolean
    Public Property DefaultCompanyUID As Guid
    Public Property DefaultCompany As String
    Public Property DefaultDepartmentUID As Guid
    Public Property DefaultDepartment As String
    Public Property DefaultWorkplaceUID As Guid
    Public Property DefaultWorkplace As String
    Public Property DefaultActivityUID As Guid
    Public Property DefaultActivity As String
    Public Property EmployeeType As MitarbeiterTyp
    Public Property EmployeeCategory As MitarbeiterKategorie
    Public Property Storno As Boolean
    Public Property ApplicationForLeaveToUID As Guid
    Public Property TimeAccountStart As Date?
    Public Property TimeAccountEnd As Date?
    Public Property EntryState As ErfassungsstatusEnum
    Public Property EmployeeSortGroupUID As Guid
    ''' <summary>
    ''' These Max/Min limit pairs are independent Doubles; the class does not check that a minimum
    ''' is at or below its maximum.
    ''' </summary>
    Public Property YearDaysMax As Double
    Public Property YearDaysMin As Double
    Public Property MonthDaysMax As Double
    Public Property MonthDaysMin As Double
    Public Property WeekDaysMax As Double
    Public Property WeekDaysMin As Double
    Public Property MonthPaymentMax As Double
    Public Property MonthPaymentMin As Double
    Public Property YearHoursMax As Double
    Public Property YearHoursMin As Double
    Public Property MonthHoursMax As Double
    Public Property MonthHoursMin As Double
    Public Property WeekHoursMax As Double
    Public Property WeekHoursMin As Double
    Public Property SortText As String
    Public Property SpeechOutput As Integer
    Public Property VisibilityRight As Sichtbarkeitslevel
    ''' <summary>
    ''' Duration does not read TrialPeriodEnd or TrialPeriodMonths; it uses only the TestPiece and
    ''' Employment dates.
    ''' </summary>
    Public Property TrialPeriodEnd As Date?
    Public Property TrialPeriodMonths As Double?
    Public Property DocumentFolder As String
    Public Property DocumentPrefix As String
    Public Property DocumentSuffix As String
    Public Property Color As Integer

    ''' <summary>
    ''' Shared, so callers can format any pair of nullable dates without an Employment instance.
    ''' Each date goes through ToShortDateString, so the text follows the current thread culture.
    ''' </summary>
    Public Shared Function GetDuration(employmentStart As Date?, employmentEnd As Date?) As String
        Dim result As New StringBuilder
        If (employmentStart.HasValue) Then
            result.Append(employmentStart.Value.ToShortDateString())
        End If
        ' The dash is written only when both ends exist. This gives four shapes: both set gives
        ' "start - end", only a start gives just the start date, only an end gives just the end
        ' date, and neither gives an empty string rather than Nothing.
        If employmentStart.HasValue AndAlso employmentEnd.HasValue Then result.Append(" - ")
        If (employmentEnd.HasValue) Then
            result.Append(employmentEnd.Value.ToShortDateString())
        End If
        Return result.ToString()
    End Function
End Class

End Namespace
