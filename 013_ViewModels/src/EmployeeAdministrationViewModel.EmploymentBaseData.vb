Imports System.ComponentModel
Imports GLExports.CommonExtensions.EntityFramework
Imports GlobalExtensions
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.EmployeesAdministration
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration.Employment
Imports ViewModels.Dialogs
Imports ViewModels.Holidays
Imports ViewModels.Services

Partial Public Class EmployeeAdministrationViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Each Employment* property below wraps one field of the current Employment. A setter writes
    ''' only when an employment is loaded and the value differs from the current one. Then it
    ''' reports the edit through OnEmploymentBaseDataChanged, so re-binding the same value never
    ''' sets HasChanges.
    ''' </summary>
    Public Property EmploymentTitle As String
        Get
            ' Every Employment* getter reads straight from the current Employment entity and none
            ' caches a value. Replacing Employment therefore changes what they all return at once.
            Return Employment?.Title
        End Get
        Set(value As String)
            ' AndAlso must keep the Employment check first. The comparison calls the getter, which
            ' reads through Employment.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentTitle, value) Then
                Employment.Title = value
                ' The title is written before the description is rebuilt, because
                ' GetEmploymentDescription reads from the employment it is given.
                OnEmploymentBaseDataChanged()
                ' Clearing the title leaves the description as just the Duration, because
                ' GetEmploymentDescription drops empty values before joining.
                EmploymentDescription = GetEmploymentDescription(Employment)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Id is edited like any other field here. Writing it takes the same mark-and-notify path, with
    ''' no check for uniqueness among the employee's employments.
    ''' </summary>
    Public Property EmploymentId As Integer
        Get
            ' With no employment loaded this yields 0 rather than Nothing.
            Return If(Employment?.Id, 0)
        End Get
        Set(value As Integer)
            ' Object.Equals boxes both Integers and compares values. Writing the Id already stored
            ' leaves the repository and HasChanges untouched.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentId, value) Then
                Employment.Id = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value lives in the view model, not on Employment. Setting it raises only its own
    ''' notification and neither marks the employment nor sets HasChanges.
    ''' </summary>
    Public Property EmploymentState As String
        Get
            Return _employmentState
        End Get
        Set
            If Not Object.Equals(_employmentState, Value) Then
                _employmentState = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property EmploymentEmployeeSortGroups As BindingList(Of NameValuePair(Of Guid))
        Get
            Return _employmentEmployeeSortGroups
        End Get
        Set
            ' BindingList does not override Equals, so this is a reference comparison. Assigning
            ' the same instance raises nothing. Edits to the list's contents are reported by the
            ' list itself, not by this property. These choice lists are not employment data and
            ' never set HasChanges.
            If Not Object.Equals(_employmentEmployeeSortGroups, Value) Then
                _employmentEmployeeSortGroups = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The chosen UID is stored on the entity without checking that it appears in
    ''' EmploymentEmployeeSortGroups. The same holds for the group and cost-centre UIDs below.
    ''' </summary>
    Public Property EmploymentEmployeeSortGroupUID As Guid
        Get
            Return Employment?.EmployeeSortGroupUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentEmployeeSortGroupUID, value) Then
                Employment.EmployeeSortGroupUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' SortPrefix, SortId and SortText are separate entity fields, and setting one never updates
    ''' the others.
    ''' </summary>
    Public Property EmploymentSortPrefix As String
        Get
            Return Employment?.SortPrefix
        End Get
        Set(value As String)
            ' For strings, Object.Equals runs String.Equals, which is ordinal and case-sensitive.
            ' Changing "abc" to "ABC" is therefore an edit that marks the employment.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentSortPrefix, value) Then
                Employment.SortPrefix = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentSortId As Integer
        Get
            Return Employment?.SortId
        End Get
        Set(value As Integer)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentSortId, value) Then
                Employment.SortId = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentEmployeeGroups As BindingList(Of NameValuePair(Of Guid))
        Get
            Return _employmentEmployeeGroups
        End Get
        Set
            ' LoadDataEmploymentBaseData assigns a new BindingList here on every employment load,
            ' along with the cost-centre and sort-group lists. The reference check always passes
            ' on load, so PropertyChanged is raised for all three even when the contents match the
            ' previous load.
            If Not Object.Equals(_employmentEmployeeGroups, Value) Then
                _employmentEmployeeGroups = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The group UID and the sort-group UID are separate fields. Choosing a group leaves the sort
    ''' group as it was.
    ''' </summary>
    Public Property EmploymentEmployeeGroupUID As Guid
        Get
            Return Employment?.EmployeeGroupUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentEmployeeGroupUID, value) Then
                Employment.EmployeeGroupUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentEmployeeTypes As BindingList(Of NameValuePair(Of MitarbeiterTyp))
        Get
            Return _employmentEmployeeTypes
        End Get
        Set
            If Not Object.Equals(_employmentEmployeeTypes, Value) Then
                _employmentEmployeeTypes = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property EmploymentEmployeeType As MitarbeiterTyp
        Get
            Return Employment?.EmployeeType
        End Get
        Set(value As MitarbeiterTyp)
            ' Enum values compare by underlying value after boxing, so writing the current
            ' MitarbeiterTyp is ignored.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentEmployeeType, value) Then
                Employment.EmployeeType = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentEmployeeCategories As BindingList(Of NameValuePair(Of MitarbeiterKategorie))
        Get
            Return _employmentEmployeeCategories
        End Get
        Set
            If Not Object.Equals(_employmentEmployeeCategories, Value) Then
                _employmentEmployeeCategories = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The category is stored separately from EmploymentEmployeeType, and neither setter adjusts
    ''' the other.
    ''' </summary>
    Public Property EmploymentEmployeeCategory As MitarbeiterKategorie
        Get
            Return Employment?.EmployeeCategory
        End Get
        Set(value As MitarbeiterKategorie)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentEmployeeCategory, value) Then
                Employment.EmployeeCategory = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentVisibilityRights As BindingList(Of NameValuePair(Of Sichtbarkeitslevel))
        Get
            Return _employmentVisibilityRights
        End Get
        Set
            If Not Object.Equals(_employmentVisibilityRights, Value) Then
                ' This is separate from the VisibilityLevels pick list, even though both hold
                ' Sichtbarkeitslevel pairs. This one raises only when a different instance is
                ' assigned.
                _employmentVisibilityRights = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property EmploymentVisibilityRight As Sichtbarkeitslevel
        Get
            Return Employment?.VisibilityRight
        End Get
        Set(value As Sichtbarkeitslevel)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentVisibilityRight, value) Then
                Employment.VisibilityRight = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentCostCenters As BindingList(Of NameValuePair(Of Guid))
        Get
            Return _employmentCostCenters
        End Get
        Set
            If Not Object.Equals(_employmentCostCenters, Value) Then
                _employmentCostCenters = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' LoadDataEmploymentBaseData rebuilds EmploymentCostCenters but leaves CostCenterUID as loaded
    ''' on the entity. A stored UID that is absent from the new list keeps its value.
    ''' </summary>
    Public Property EmploymentCostCenterUID As Guid
        Get
            Return Employment?.CostCenterUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentCostCenterUID, value) Then
                Employment.CostCenterUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentCalculationModelUID As Guid
        Get
            Return Employment?.CalculationModelUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentCalculationModelUID, value) Then
                Employment.CalculationModelUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This writes SettlementFirmUID, the same field AddEditAnualData uses to look up the company
    ''' for the holiday dialog. A change here changes which company that dialog receives.
    ''' </summary>
    <Obsolete>
    Public Property EmploymentCompanyUID As Guid
        Get
            Return Employment?.SettlementFirmUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentCompanyUID, value) Then
                Employment.SettlementFirmUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentTaxDataUID As Guid?
        Get
            Return Employment?.TaxDataUID
        End Get
        Set(value As Guid?)
            ' Object.Equals on two empty Guid? values boxes both to Nothing and returns True, so
            ' clearing an already unset link does not mark the employment. Nothing against a set
            ' UID counts as a change. EmploymentSocialInsuranceDataUID follows the same rule.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentTaxDataUID, value) Then
                Employment.TaxDataUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentSocialInsuranceDataUID As Guid?
        Get
            Return Employment?.SocialInsuranceDataUID
        End Get
        Set(value As Guid?)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentSocialInsuranceDataUID, value) Then
                Employment.SocialInsuranceDataUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Notes compare ordinally, so a change in line endings alone counts as an edit.
    ''' </summary>
    Public Property EmploymentNote As String
        Get
            Return Employment?.Note
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentNote, value) Then
                Employment.Note = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentBossUID As Guid?
        Get
            Return Employment?.BossUID
        End Get
        Set(value As Guid?)
            ' Only the id is stored. The boss name comes from Employment.Boss.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentBossUID, value) Then
                Employment.BossUID = value
                OnEmploymentBaseDataChanged()
                ' EmploymentBoss has no setter of its own, so bound views would not refresh it
                ' without this extra notification after each boss id change.
                OnPropertyChanged(NameOf(EmploymentBoss))
            End If
        End Set
    End Property

    Public ReadOnly Property EmploymentBoss As String
        Get
            Return Employment?.Boss
        End Get
    End Property

    Public Property EmploymentPosition As String
        Get
            Return Employment?.Position
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentPosition, value) Then
                Employment.Position = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentInstructorUID1 As Guid?
        Get
            Return Employment?.InstructorUID1
        End Get
        Set(value As Guid?)
            ' The two instructor slots, and below them the two judge slots, are written
            ' independently. Nothing stops the same UID from being stored in both slots of a pair.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentInstructorUID1, value) Then
                Employment.InstructorUID1 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentInstructorUID2 As Guid?
        Get
            Return Employment?.InstructorUID2
        End Get
        Set(value As Guid?)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentInstructorUID2, value) Then
                Employment.InstructorUID2 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentJudgeUID1 As Guid?
        Get
            Return Employment?.JudgeUID1
        End Get
        Set(value As Guid?)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentJudgeUID1, value) Then
                Employment.JudgeUID1 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentJudgeUID2 As Guid?
        Get
            Return Employment?.JudgeUID2
        End Get
        Set(value As Guid?)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentJudgeUID2, value) Then
                Employment.JudgeUID2 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a plain Guid, not Guid?, so unlike the boss, instructor and judge links it cannot be
    ''' cleared to Nothing.
    ''' </summary>
    Public Property EmploymentStampmodelUID As Guid
        Get
            Return Employment?.StampmodelUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentStampmodelUID, value) Then
                Employment.StampmodelUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentExportLohnManagerEmployeeId As String
        Get
            Return Employment?.ExportLohnManagerEmployeeId
        End Get
        Set(value As String)
            ' Export identifiers are stored exactly as given, with no trimming or format check. "
            ' 12" and "12" therefore differ, and adding a leading space alone marks the
            ' employment.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentExportLohnManagerEmployeeId, value) Then
                Employment.ExportLohnManagerEmployeeId = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentExportLohnManagerEmploymentId As String
        Get
            Return Employment?.ExportLohnManagerEmploymentId
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentExportLohnManagerEmploymentId, value) Then
                Employment.ExportLohnManagerEmploymentId = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentExportDatev As String
        Get
            Return Employment?.ExportDatev
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentExportDatev, value) Then
                Employment.ExportDatev = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentExportServiceNumber As String
        Get
            Return Employment?.ExportServiceNumber
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentExportServiceNumber, value) Then
                Employment.ExportServiceNumber = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The four StopLight thresholds are independent and nothing checks their order. Minus1 may be
    ''' set below Minus2, or Plus1 above Plus2.
    ''' </summary>
    Public Property EmploymentStopLightHoursMinus2 As Double
        Get
            Return Employment?.StopLightHoursMinus2
        End Get
        Set(value As Double)
            ' Double.Equals treats NaN as equal to NaN and 0.0 as equal to -0.0. Rewriting NaN or
            ' flipping the sign of zero does not mark the employment, but any other difference,
            ' even in the last bit, does.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentStopLightHoursMinus2, value) Then
                Employment.StopLightHoursMinus2 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentStopLightHoursMinus1 As Double
        Get
            Return Employment?.StopLightHoursMinus1
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentStopLightHoursMinus1, value) Then
                Employment.StopLightHoursMinus1 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentStopLightHoursPlus1 As Double
        Get
            Return Employment?.StopLightHoursPlus1
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentStopLightHoursPlus1, value) Then
                Employment.StopLightHoursPlus1 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentStopLightHoursPlus2 As Double
        Get
            Return Employment?.StopLightHoursPlus2
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentStopLightHoursPlus2, value) Then
                Employment.StopLightHoursPlus2 = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list on each call, with one entry for every defined Zeitkontoart value.
    ''' Enum.GetValues orders them by underlying value, not by declaration order. Display names come
    ''' from _enumNameService.
    ''' </summary>
    Public Function GetTimeAccountTypes() As List(Of NameValuePair(Of Zeitkontoart))
        Return [Enum].GetValues(GetType(Zeitkontoart)).Cast(Of Zeitkontoart)().
               Select(Function(v) New NameValuePair(Of Zeitkontoart) With {.Value = v, .Name = _enumNameService.GetName(v)}).ToList()
    End Function


    Public Property TimeAccountTypes As BindingList(Of NameValuePair(Of Zeitkontoart))
        Get
            Return _timeAccountsTypes
        End Get
        Set
            If Not Object.Equals(_timeAccountsTypes, Value) Then
                _timeAccountsTypes = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Property EmploymentTimeAccountType As Zeitkontoart
        Get
            ' With no employment loaded this returns KeinZeitkonto (-1) instead of the default
            ' member. The setter ignores writes in that state.
            Return If(Employment?.TimeAccountType, Zeitkontoart.KeinZeitkonto)
        End Get
        Set(value As Zeitkontoart)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentTimeAccountType, value) Then
                Employment.TimeAccountType = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentShowInAushangManager As Boolean
        Get
            Return Employment?.ShowInAushangManager
        End Get
        Set(value As Boolean)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentShowInAushangManager, value) Then
                Employment.ShowInAushangManager = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDefaultCompanyUID As Guid
        Get
            Return Employment?.DefaultCompanyUID
        End Get
        Set(value As Guid)
            ' Each default is stored on its own. Changing DefaultCompanyUID leaves
            ' DefaultDepartmentUID, DefaultWorkplaceUID and DefaultActivityUID unchanged, so a
            ' department chosen under the previous company stays until it is set again.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDefaultCompanyUID, value) Then
                Employment.DefaultCompanyUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDefaultDepartmentUID As Guid
        Get
            Return Employment?.DefaultDepartmentUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDefaultDepartmentUID, value) Then
                Employment.DefaultDepartmentUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDefaultWorkplaceUID As Guid
        Get
            Return Employment?.DefaultWorkplaceUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDefaultWorkplaceUID, value) Then
                Employment.DefaultWorkplaceUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDefaultActivityUID As Guid
        Get
            Return Employment?.DefaultActivityUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDefaultActivityUID, value) Then
                Employment.DefaultActivityUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentStorno As Boolean
        Get
            Return Employment?.Storno
        End Get
        Set(value As Boolean)
            ' Setting Storno only writes the flag and marks the employment. The employment stays
            ' in Employments and remains the current Employment.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentStorno, value) Then
                Employment.Storno = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentApplicationForLeaveToUID As Guid
        Get
            Return Employment?.ApplicationForLeaveToUID
        End Get
        Set(value As Guid)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentApplicationForLeaveToUID, value) Then
                ' This is a plain Guid like StampmodelUID, so it cannot be cleared to Nothing.
                Employment.ApplicationForLeaveToUID = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentTimeAccountStart As DateTime?
        Get
            Return Employment?.TimeAccountStart
        End Get
        Set(value As DateTime?)
            ' DateTime.Equals compares ticks and ignores Kind, so the same clock time with a
            ' different Kind is not a change. Start and end are set independently, with no check
            ' that the start comes before the end.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentTimeAccountStart, value) Then
                Employment.TimeAccountStart = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentTimeAccountEnd As DateTime?
        Get
            Return Employment?.TimeAccountEnd
        End Get
        Set(value As DateTime?)
            ' Setting Nothing over an end that is already Nothing counts as equal, so it does
            ' nothing.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentTimeAccountEnd, value) Then
                Employment.TimeAccountEnd = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentEntryState As ErfassungsstatusEnum
        Get
            Return Employment?.EntryState
        End Get
        Set(value As ErfassungsstatusEnum)
            ' An enum variable can hold any integer, and this setter stores whatever
            ' ErfassungsstatusEnum value it receives without checking that it is a defined member.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentEntryState, value) Then
                Employment.EntryState = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each Max and Min pair below is written independently, and no setter compares against its
    ''' partner. A YearDaysMax of 10 with a YearDaysMin of 20 is stored as entered.
    ''' </summary>
    Public Property EmploymentYearDaysMax As Double
        Get
            Return Employment?.YearDaysMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentYearDaysMax, value) Then
                Employment.YearDaysMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentYearDaysMin As Double
        Get
            Return Employment?.YearDaysMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentYearDaysMin, value) Then
                Employment.YearDaysMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentMonthDaysMax As Double
        Get
            Return Employment?.MonthDaysMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentMonthDaysMax, value) Then
                Employment.MonthDaysMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentMonthDaysMin As Double
        Get
            Return Employment?.MonthDaysMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentMonthDaysMin, value) Then
                Employment.MonthDaysMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentWeekDaysMax As Double
        Get
            Return Employment?.WeekDaysMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentWeekDaysMax, value) Then
                Employment.WeekDaysMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentWeekDaysMin As Double
        Get
            Return Employment?.WeekDaysMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentWeekDaysMin, value) Then
                Employment.WeekDaysMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Payment bounds are Doubles, so 0.1 + 0.2 does not equal 0.3, and writing that sum over a
    ''' stored 0.3 counts as a change.
    ''' </summary>
    Public Property EmploymentMonthPaymentMax As Double
        Get
            Return Employment?.MonthPaymentMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentMonthPaymentMax, value) Then
                Employment.MonthPaymentMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentMonthPaymentMin As Double
        Get
            Return Employment?.MonthPaymentMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentMonthPaymentMin, value) Then
                Employment.MonthPaymentMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hour limits are separate fields from the day limits above. Setting YearHoursMax does not
    ''' convert or update YearDaysMax.
    ''' </summary>
    Public Property EmploymentYearHoursMax As Double
        Get
            Return Employment?.YearHoursMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentYearHoursMax, value) Then
                Employment.YearHoursMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentYearHoursMin As Double
        Get
            Return Employment?.YearHoursMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentYearHoursMin, value) Then
                Employment.YearHoursMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentMonthHoursMax As Double
        Get
            Return Employment?.MonthHoursMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentMonthHoursMax, value) Then
                Employment.MonthHoursMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentMonthHoursMin As Double
        Get
            Return Employment?.MonthHoursMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentMonthHoursMin, value) Then
                Employment.MonthHoursMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentWeekHoursMax As Double
        Get
            Return Employment?.WeekHoursMax
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentWeekHoursMax, value) Then
                Employment.WeekHoursMax = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentWeekHoursMin As Double
        Get
            Return Employment?.WeekHoursMin
        End Get
        Set(value As Double)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentWeekHoursMin, value) Then
                Employment.WeekHoursMin = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentSortText As String
        Get
            Return Employment?.SortText
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentSortText, value) Then
                Employment.SortText = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentSpeechOutput As Integer
        Get
            Return Employment?.SpeechOutput
        End Get
        Set(value As Integer)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentSpeechOutput, value) Then
                Employment.SpeechOutput = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDocumentFolder As String
        Get
            Return Employment?.DocumentFolder
        End Get
        Set(value As String)
            ' Folder, prefix and suffix are stored as plain strings, with no path validation or
            ' existence check here.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDocumentFolder, value) Then
                Employment.DocumentFolder = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDocumentPrefix As String
        Get
            Return Employment?.DocumentPrefix
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDocumentPrefix, value) Then
                Employment.DocumentPrefix = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentDocumentSuffix As String
        Get
            Return Employment?.DocumentSuffix
        End Get
        Set(value As String)
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentDocumentSuffix, value) Then
                Employment.DocumentSuffix = value
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property

    Public Property EmploymentColor As Integer
        Get
            ' With no employment loaded the bound colour falls back to opaque white.
            Return If(Employment?.Color, Drawing.Color.White.ToArgb())
        End Get
        Set(value As Integer)
            ' The check compares the raw value with the stored opaque one. Setting &H00336699
            ' while &HFF336699 is stored still passes, rewrites the same colour and marks the
            ' employment.
            If Employment IsNot Nothing AndAlso Not Object.Equals(EmploymentColor, value) Then
                ' The Or sets the top byte, which holds alpha in an ARGB Integer, so the stored
                ' colour is always fully opaque. For example, &H00336699 is stored as &HFF336699.
                ' The other bits are kept as given.
                Employment.Color = value Or &HFF000000
                OnEmploymentBaseDataChanged()
            End If
        End Set
    End Property


#Region "Methods"

    ''' <summary>
    ''' CallerMemberName passes the name of the calling property, so each setter raises a change
    ''' notification for itself without naming it. A call from an ordinary method would raise that
    ''' method's name instead.
    ''' </summary>
    Private Sub OnEmploymentBaseDataChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        ' No employment means nothing to mark. Returning here also leaves HasChanges untouched.
        If Employment Is Nothing Then Return
        ' The entity is registered as modified with the repository before listeners are notified.
        ' Handlers that react to the notification therefore already see it as changed.
        _employmentRepository.MarkAsChanged(Employment)
        ' The name is the caller's, so an edit to EmploymentNote notifies for EmploymentNote, and
        ' EmploymentBossUID notifies for itself before EmploymentBoss. Renaming a property also
        ' renames its notification, and bound views must use the new name.
        OnPropertyChanged(propertyName)
        ' HasChanges is set last and only ever raised here, never cleared.
        HasChanges = True
    End Sub

    ''' <summary>
    ''' Pass Nothing to add a new yearly entry, or an existing entry to edit it. Employment and
    ''' EmploymentAnualDatas must be set before calling, since both are dereferenced without a
    ''' check.
    ''' </summary>
    Public Sub AddEditAnualData(anualData As AnualData)
        ' These are the years already used by this employment's entries, given to the holiday
        ' dialog.
        Dim listOfYears = EmploymentAnualDatas.[Select](Function(y) y.Year).ToList()
        ' isEdit starts True and is switched off only for Nothing. Any non-Nothing argument, even
        ' one not in EmploymentAnualDatas, takes the edit path and is only marked, never added.
        Dim isEdit = True
        ' For an employment with entries in two different years, adding passes both years to the
        ' dialog. Editing the second entry passes only the first year.
        If anualData Is Nothing Then
            isEdit = False
            ' A new entry starts with 8 hours per holiday, a monthly calculation base and zero
            ' residual, expired, compensated, full-month day, previously taken and flat values. It
            ' is linked to the current employment by EmploymentUID before the dialog sees it.
            anualData = New AnualData With {.EmploymentUID = EmploymentUID, .ResidualHolidays = 0.0, .ExpiredHolidays = 0.0, .HoursPerHoliday = 8.0, .HolidayCompensation = 0.0, .HolidayCalculationBase = UrlaubsberechnungsbasisEnum.Monate, .FullMonthFromDays = 0, .TakenHolidaysPreviousEmployment = 0, .FlatHours = 0.0}
        Else
            ' When editing, the entry's own year is taken out so that only the other entries'
            ' years are passed. List.Remove drops only the first match, so if two entries share
            ' that year, the year stays in the list.
            listOfYears.Remove(anualData.Year)
        End If
        ' The company is resolved from the settlement firm, the field behind the obsolete
        ' EmploymentCompanyUID property.
        Dim company = _companyRepository.GetCompany(Employment.SettlementFirmUID)
        ' The disability list is passed as a fresh List, or as Nothing when
        ' EmployeeDegreesOfDisability is Nothing. When the dialog returns False, nothing is added,
        ' marked or selected, and HasChanges stays as it was.
        If _showCalcHolidayCommand.ShowCalcHolidays(listOfYears, company, Employee, EmployeeDegreesOfDisability?.ToList(), anualData, Employment, _enumNameService) Then
            ' isEdit, not a Nothing check, decides here, because on the add path anualData was
            ' already replaced with a new object.
            If Not isEdit Then
                ' A new entry goes to both the repository and the bound collection. Skipping the
                ' collection would save it without showing it. Skipping the repository would show
                ' it without saving it.
                _anualDataRepository.Add(anualData)
                ' Add appends, so a new entry appears after the loaded ones whatever its year.
                EmploymentAnualDatas.Add(anualData)
            Else
                ' An existing entry is already in both places, so it only needs to be marked as
                ' modified.
                _anualDataRepository.MarkAsChanged(anualData)
            End If
            ' The added or edited entry becomes the current selection.
            Me.AnualData = anualData
            ' Set directly because yearly entries do not go through OnEmploymentBaseDataChanged.
            HasChanges = True
        End If
    End Sub

#End Region

End Class
