' Four data holders describe parts of an employment, and each carries an EmploymentUID that
' matches, by name and type, the key on Employment. They hold social-security settings, per-year
' holiday figures, contract figures for hours, pay, bank details and costs, and a default
' working-shift model assigned over a validity range. Every property reads and writes its own
' private backing field, and the only transformation is SocialSecurityData.ValidFrom, which
' truncates to the first of the month. The classes share no state and need no call order. The
' backing fields of SocialSecurityData, AnualData and the first three regions of ContractData
' carry IgnoreDataMember.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employment
    ''' <summary>
    ''' Holds social-security settings that apply from ValidFrom to the employment named by
    ''' EmploymentUID. Nothing in the class ties GroupOfPerson, ContributionGroup or the insurance
    ''' strings to one another, so any consistency between them is up to callers.
    ''' </summary>
    Public Class SocialSecurityData
        ''' <summary>
        ''' IgnoreDataMember keeps serializers that honour the System.Runtime.Serialization
        ''' attributes from writing these fields, which leaves the public properties as the members
        ''' that carry the values.
        ''' </summary>
        <IgnoreDataMember> Private _SocialSecurityDataUID As Guid
        <IgnoreDataMember> Private _EmploymentUID As Guid
        ''' <summary>
        ''' Written only through the ValidFrom setter, so once set it holds day 1 of a month at
        ''' midnight.
        ''' </summary>
        <IgnoreDataMember> Private _validFrom As Date
        ''' <summary>
        ''' Nullable, so Nothing marks a missing person-group key as distinct from any number.
        ''' </summary>
        <IgnoreDataMember> Private _GroupOfPerson As Integer?
        <IgnoreDataMember> Private _ContributionGroup As String
        <IgnoreDataMember> Private _HealthInsuranceNumber As String
        <IgnoreDataMember> Private _HealthInsurance As String
        <IgnoreDataMember> Private _JobRoleCode As String
        <IgnoreDataMember> Private _MultipleEmployed As Boolean
        <IgnoreDataMember> Private _PensionInsuranceIncrease As Boolean

        ''' <summary>
        ''' Dieser Identifier wird in der Datenbank als Auto-Increment vergeben.
        ''' </summary>
        Public Property SocialSecurityDataUID As Guid
            Get
                Return _SocialSecurityDataUID
            End Get
            Set(value As Guid)
                ' The setter takes any value, and nothing in this class generates the identifier.
                _SocialSecurityDataUID = value
            End Set
        End Property

        ''' <summary>
        ''' This links the row to an employment by value only; no Employment object is held and
        ''' nothing checks that the key exists.
        ''' </summary>
        Public Property EmploymentUID As Guid
            Get
                Return _EmploymentUID
            End Get
            Set(value As Guid)
                _EmploymentUID = value
            End Set
        End Property

        ''' <summary>
        ''' Both accessors rebuild the date from Year and Month with day 1. This drops the day, the
        ''' time of day and the Kind, which becomes Unspecified. For example, a value on the 17th of
        ''' a month at 14:30 is stored and returned as the 1st of that month at 00:00, so any two
        ''' values from the same month compare equal.
        ''' </summary>
        Public Property ValidFrom As Date
            Get
                Return New Date(_validFrom.Year, _validFrom.Month, 1)
            End Get
            Set(value As Date)
                _validFrom = New Date(value.Year, value.Month, 1)
            End Set
        End Property

        ''' <summary>
        ''' Die verwendete Personengruppenschlüssel können der gkv Seite entnommen werden.
        ''' http://www.gkv-datenaustausch.de/media/dokumente/arbeitgeber_1/meldeverfahren_7/datensatz_35/Grouping_DSK_1032.pdf
        ''' </summary>
        Public Property GroupOfPerson As Integer?
            Get
                Return _GroupOfPerson
            End Get
            Set(value As Integer?)
                _GroupOfPerson = value
            End Set
        End Property

        ''' <summary>
        ''' http://www.sozialversicherung-kompetent.de/fileadmin/user_upload/migriert/media/dokumente/20409.pdf
        ''' </summary>
        Public Property ContributionGroup As String
            Get
                Return _ContributionGroup
            End Get
            Set(value As String)
                _ContributionGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Nur für Saarland nötig. Die Versichertennummer.
        ''' </summary>
        Public Property HealthInsuranceNumber As String
            Get
                Return _HealthInsuranceNumber
            End Get
            Set(value As String)
                ' Stored as given, with no format check, and Nothing is accepted.
                _HealthInsuranceNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Hier wird der Bundesweit eindeutige Schlüssel mit 9 Ziffern eingetragen, der vall kkassenspezifisch für den Arbeitnehmer vergeben wird.
        ''' </summary>
        Public Property HealthInsurance As String
            Get
                Return _HealthInsurance
            End Get
            Set(value As String)
                ' Stored unchanged. The nine-digit rule in the summary is not enforced here, so
                ' length and digits must be checked before assignment where they matter.
                _HealthInsurance = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as free text with no format enforced.
        ''' </summary>
        Public Property JobRoleCode As String
            Get
                Return _JobRoleCode
            End Get
            Set(value As String)
                _JobRoleCode = value
            End Set
        End Property

        ''' <summary>
        ''' MultipleEmployed and PensionInsuranceIncrease are False on a new instance until set.
        ''' </summary>
        Public Property MultipleEmployed As Boolean
            Get
                Return _MultipleEmployed
            End Get
            Set(value As Boolean)
                _MultipleEmployed = value
            End Set
        End Property

        Public Property PensionInsuranceIncrease As Boolean
            Get
                Return _PensionInsuranceIncrease
            End Get
            Set(value As Boolean)
                _PensionInsuranceIncrease = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds holiday figures tied to an employment by EmploymentUID and to a Year. The class sets
    ''' no range on Year and keeps no relation between the figures; for example, ExpiredHolidays is
    ''' not derived here from ResidualHolidays or AnualHolidays.
    ''' </summary>
    Public Class AnualData
        <IgnoreDataMember> Private _EmploymentUID As Guid
        <IgnoreDataMember> Private _Year As Integer
        ''' <summary>
        ''' Holiday amounts are Double, so fractional days such as 2.5 can be stored.
        ''' TakenHolidaysPreviousEmployment and FullMonthFromDays are Integer and hold whole numbers
        ''' only.
        ''' </summary>
        <IgnoreDataMember> Private _AnualHolidays As Double
        <IgnoreDataMember> Private _ResidualHolidays As Double
        <IgnoreDataMember> Private _ExpiredHolidays As Double
        <IgnoreDataMember> Private _HoursPerHoliday As Double
        <IgnoreDataMember> Private _HolidayCompensation As Double
        <IgnoreDataMember> Private _HolidayCalculationBase As UrlaubsberechnungsbasisEnum
        <IgnoreDataMember> Private _FullMonthFromDays As Integer
        <IgnoreDataMember> Private _TakenHolidaysPreviousEmployment As Integer
        <IgnoreDataMember> Private _FlatHours As Double
        <IgnoreDataMember> Private _AdditionalHolidaysAge1 As Double
        <IgnoreDataMember> Private _AdditionalHolidaysAge2 As Double
        <IgnoreDataMember> Private _AdditionalHolidaysDegreeOfDisability As Double

        ''' <summary>
        ''' This is the same value-only link to the employment as in the other classes here; Year
        ''' gives these figures their second key value.
        ''' </summary>
        Public Property EmploymentUID As Guid
            Get
                Return _EmploymentUID
            End Get
            Set(value As Guid)
                _EmploymentUID = value
            End Set
        End Property

        ''' <summary>
        ''' A plain Integer with no range check; it is 0 on a new instance.
        ''' </summary>
        Public Property Year As Integer
            Get
                Return _Year
            End Get
            Set(value As Integer)
                _Year = value
            End Set
        End Property
        ''' <summary>
        ''' The holidays that will be collected the next working year.
        ''' </summary>
        ''' <remarks>If there is no entry per employee or year, the calculation will display a warning and use the
        ''' default holidays for the task.</remarks>
        Public Property AnualHolidays As Double
            Get
                Return _AnualHolidays
            End Get
            Set(value As Double)
                _AnualHolidays = value
            End Set
        End Property
        ''' <summary>
        ''' The holidays that are transfered from the previous year
        ''' </summary>
        Public Property ResidualHolidays As Double
            Get
                Return _ResidualHolidays
            End Get
            Set(value As Double)
                _ResidualHolidays = value
            End Set
        End Property
        ''' <summary>
        ''' The expired holidays at the end of a year or a working period. This will be edited by the calculation
        ''' </summary>
        Public Property ExpiredHolidays As Double
            Get
                Return _ExpiredHolidays
            End Get
            Set(value As Double)
                _ExpiredHolidays = value
            End Set
        End Property
        ''' <summary>
        ''' A holiday under this working condition will hold how many hours.
        ''' </summary>
        Public Property HoursPerHoliday As Double
            Get
                Return _HoursPerHoliday
            End Get
            Set(value As Double)
                _HoursPerHoliday = value
            End Set
        End Property

        Public Property HolidayCompensation As Double
            Get
                Return _HolidayCompensation
            End Get
            Set(value As Double)
                _HolidayCompensation = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as set; changing the enum value does not recompute any other figure in this
        ''' class.
        ''' </summary>
        Public Property HolidayCalculationBase As UrlaubsberechnungsbasisEnum
            Get
                Return _HolidayCalculationBase
            End Get
            Set(value As UrlaubsberechnungsbasisEnum)
                _HolidayCalculationBase = value
            End Set
        End Property
        ''' <summary>
        ''' The first working day in a month from this working condition requires how many days?
        ''' </summary>
        Public Property FullMonthFromDays As Integer
            Get
                Return _FullMonthFromDays
            End Get
            Set(value As Integer)
                _FullMonthFromDays = value
            End Set
        End Property
        ''' <summary>
        ''' For employment ends and starts in between the year. In case of working time accounts.
        ''' </summary>
        Public Property TakenHolidaysPreviousEmployment As Integer
            Get
                Return _TakenHolidaysPreviousEmployment
            End Get
            Set(value As Integer)
                _TakenHolidaysPreviousEmployment = value
            End Set
        End Property
        ''' <summary>
        ''' How many actual and hours will this employee hold per week. This working condition only.
        ''' </summary>
        Public Property FlatHours As Double
            Get
                Return _FlatHours
            End Get
            Set(value As Double)
                _FlatHours = value
            End Set
        End Property

#Region "Additional holidays"
        ''' <summary>
        ''' The three additional-holiday amounts are stored separately, and this class does not add
        ''' them into AnualHolidays.
        ''' </summary>
        Public Property AdditionalHolidaysAge1 As Double
            Get
                Return _AdditionalHolidaysAge1
            End Get
            Set(value As Double)
                _AdditionalHolidaysAge1 = value
            End Set
        End Property

        Public Property AdditionalHolidaysAge2 As Double
            Get
                Return _AdditionalHolidaysAge2
            End Get
            Set(value As Double)
                _AdditionalHolidaysAge2 = value
            End Set
        End Property

        Public Property AdditionalHolidaysDegreeOfDisability As Double
            Get
                Return _AdditionalHolidaysDegreeOfDisability
            End Get
            Set(value As Double)
                _AdditionalHolidaysDegreeOfDisability = value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Holds the contract figures for one employment in regions for working hours, rates, payment
    ''' and bank details, and monthly costs. No property derives from another, so each value reads
    ''' back exactly as it was set.
    ''' </summary>
    Public Class ContractData
        <IgnoreDataMember> Private _EmploymentUID As Guid
        <IgnoreDataMember> Private _PaymentModelUID As Guid?

#Region "Working hours dimension"
        ''' <summary>
        ''' Hours per week
        ''' </summary>
        <IgnoreDataMember> Private _HoursPerWeek As Double
        ''' <summary>
        ''' An Integer, so only whole days per week fit, while the hour figures beside it are
        ''' Double.
        ''' </summary>
        <IgnoreDataMember> Private _DaysPerWeek As Integer
        <IgnoreDataMember> Private _HoursPerMonths As Double
        <IgnoreDataMember> Private _IncludedOvertimeHours As Double
#End Region

#Region "Gusto dimension"
        ''' <summary>
        ''' The rates in this region are unvalidated Doubles, so zero or negative values pass
        ''' through unchanged.
        ''' </summary>
        <IgnoreDataMember> Private _Wage As Double
        <IgnoreDataMember> Private _DefaultHourlyWage As Double
        <IgnoreDataMember> Private _DefaultHourlyCosts As Double
        <IgnoreDataMember> Private _DefaultHourlyPoints As Double
        <IgnoreDataMember> Private _PremiumPayBase As Double
#End Region

#Region "Payment dimension"
        <IgnoreDataMember> Private _AdvanceHourlyWage As Double
        ''' <summary>
        ''' The bank fields below are kept whatever PaymentMethod is chosen; changing the method
        ''' does not clear them.
        ''' </summary>
        <IgnoreDataMember> Private _PaymentMethod As ZahlwegEnum
        ''' <summary>
        ''' Bankleitzahl
        ''' </summary>
        <IgnoreDataMember> Private _BankCodeNumber As String
        ''' <summary>
        ''' BIC
        ''' </summary>
        <IgnoreDataMember> Private _BIC As String
        ''' <summary>
        ''' Bank name
        ''' </summary>
        <IgnoreDataMember> Private _BankName As String
        ''' <summary>
        ''' The account details are plain strings with no format or checksum check. The
        ''' BankCodeNumber and AccountNumber pair and the IBAN and BIC pair can be held at the same
        ''' time, and neither pair is derived from the other.
        ''' </summary>
        <IgnoreDataMember> Private _AccountNumber As String
        <IgnoreDataMember> Private _IBAN As String

#End Region
#Region "Costs dimension"
        ''' <summary>
        ''' The cost amounts are Single, not Double like the rates above. Single keeps about seven
        ''' significant decimal digits, so converting between the two types can show small rounding
        ''' differences.
        ''' </summary>
        Private _MonthlySalary As Single
        Private _SpecialPayment1 As Single
        Private _SpecialPayment2 As Single
        Private _SpecialPayment3 As Single
        Private _EmployerAdditionalCosts As Single
        Private _MonthlyCostsPayoff As Single
        Private _MonthlyCostsAdministration As Single
        Private _MonthlyCostsNonMonetaryRemuneration As Single
        Private _MonthlyCostsOther As Single
#End Region

        Public Property EmploymentUID As Guid
            Get
                Return _EmploymentUID
            End Get
            Set(value As Guid)
                _EmploymentUID = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing when no payment model is linked. Reading .Value in that case throws, so check
        ''' HasValue first.
        ''' </summary>
        Public Property PaymentModelUID As Guid?
            Get
                Return _PaymentModelUID
            End Get
            Set(value As Guid?)
                _PaymentModelUID = value
            End Set
        End Property

        Public Property HoursPerWeek As Double
            Get
                Return _HoursPerWeek
            End Get
            Set(value As Double)
                _HoursPerWeek = value
            End Set
        End Property

        Public Property DaysPerWeek As Integer
            Get
                Return _DaysPerWeek
            End Get
            Set(value As Integer)
                _DaysPerWeek = value
            End Set
        End Property

        ''' <summary>
        ''' Stored independently of HoursPerWeek and DaysPerWeek; setting either of those does not
        ''' update this value.
        ''' </summary>
        Public Property HoursPerMonths As Double
            Get
                Return _HoursPerMonths
            End Get
            Set(value As Double)
                _HoursPerMonths = value
            End Set
        End Property

        Public Property IncludedOvertimeHours As Double
            Get
                Return _IncludedOvertimeHours
            End Get
            Set(value As Double)
                _IncludedOvertimeHours = value
            End Set
        End Property


        ''' <summary>
        ''' Wage sits beside DefaultHourlyWage with no relation enforced between the two; each is
        ''' stored as set.
        ''' </summary>
        Public Property Wage As Double
            Get
                Return _Wage
            End Get
            Set(value As Double)
                _Wage = value
            End Set
        End Property

        Public Property DefaultHourlyWage As Double
            Get
                Return _DefaultHourlyWage
            End Get
            Set(value As Double)
                _DefaultHourlyWage = value
            End Set
        End Property

        Public Property DefaultHourlyCosts As Double
            Get
                Return _DefaultHourlyCosts
            End Get
            Set(value As Double)
                _DefaultHourlyCosts = value
            End Set
        End Property

        Public Property DefaultHourlyPoints As Double
            Get
                Return _DefaultHourlyPoints
            End Get
            Set(value As Double)
                _DefaultHourlyPoints = value
            End Set
        End Property

        Public Property PremiumPayBase As Double
            Get
                Return _PremiumPayBase
            End Get
            Set(value As Double)
                _PremiumPayBase = value
            End Set
        End Property

        Public Property AdvanceHourlyWage As Double
            Get
                Return _AdvanceHourlyWage
            End Get
            Set(value As Double)
                _AdvanceHourlyWage = value
            End Set
        End Property

        Public Property PaymentMethod As ZahlwegEnum
            Get
                Return _PaymentMethod
            End Get
            Set(value As ZahlwegEnum)
                _PaymentMethod = value
            End Set
        End Property

        Public Property BankCodeNumber As String
            Get
                Return _BankCodeNumber
            End Get
            Set(value As String)
                _BankCodeNumber = value
            End Set
        End Property

        Public Property BIC As String
            Get
                Return _BIC
            End Get
            Set(value As String)
                _BIC = value
            End Set
        End Property

        Public Property BankName As String
            Get
                Return _BankName
            End Get
            Set(value As String)
                _BankName = value
            End Set
        End Property

        Public Property AccountNumber As String
            Get
                Return _AccountNumber
            End Get
            Set(value As String)
                _AccountNumber = value
            End Set
        End Property

        Public Property IBAN As String
            Get
                Return _IBAN
            End Get
            Set(value As String)
                _IBAN = value
            End Set
        End Property

        Public Property MonthlySalary As Single
            Get
                Return _MonthlySalary
            End Get
            Set(value As Single)
                _MonthlySalary = value
            End Set
        End Property

        Public Property SpecialPayment1 As Single
            Get
                Return _SpecialPayment1
            End Get
            Set(value As Single)
                _SpecialPayment1 = value
            End Set
        End Property

        Public Property SpecialPayment2 As Single
            Get
                Return _SpecialPayment2
            End Get
            Set(value As Single)
                _SpecialPayment2 = value
            End Set
        End Property

        Public Property SpecialPayment3 As Single
            Get
                Return _SpecialPayment3
            End Get
            Set(value As Single)
                _SpecialPayment3 = value
            End Set
        End Property

        Public Property EmployerAdditionalCosts As Single
            Get
                Return _EmployerAdditionalCosts
            End Get
            Set(value As Single)
                _EmployerAdditionalCosts = value
            End Set
        End Property

        Public Property MonthlyCostsPayoff As Single
            Get
                Return _MonthlyCostsPayoff
            End Get
            Set(value As Single)
                _MonthlyCostsPayoff = value
            End Set
        End Property

        Public Property MonthlyCostsAdministration As Single
            Get
                Return _MonthlyCostsAdministration
            End Get
            Set(value As Single)
                _MonthlyCostsAdministration = value
            End Set
        End Property

        Public Property MonthlyCostsNonMonetaryRemuneration As Single
            Get
                Return _MonthlyCostsNonMonetaryRemuneration
            End Get
            Set(value As Single)
                _MonthlyCostsNonMonetaryRemuneration = value
            End Set
        End Property

        Public Property MonthlyCostsOther As Single
            Get
                Return _MonthlyCostsOther
            End Get
            Set(value As Single)
                _MonthlyCostsOther = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Assigns a default working-shift model to an employment from ValidFrom to ValidUntil, with
    ''' BalanceStart and BalanceEnd values. The model is held as an object, next to separate UID and
    ''' text fields named after it. The setters never synchronise these, so a caller that changes
    ''' one must update the others.
    ''' </summary>
    Public Class WorkingShiftModel
        Private _WorkingShiftModelUID As Guid
        Private _DefaultWorkingShiftModelUID As Guid
        ''' <summary>
        ''' A reference of type Company.DefaultWorkingShiftModel; it stays Nothing until assigned,
        ''' even when the UID and text fields are filled.
        ''' </summary>
        Private _DefaultWorkingShiftModel As EmployeesAdministration.Company.DefaultWorkingShiftModel
        Private _DefaultWorkingShiftModelTitle As String
        Private _DefaultWorkingShiftModelDefaultAbsenceType As String
        Private _DefaultWorkingShiftModelDefaultWorkingTimeType As String
        Private _EmploymentUID As Guid
        ''' <summary>
        ''' Stored as given, keeping the day and time of day, unlike SocialSecurityData.ValidFrom,
        ''' which truncates to the first of the month.
        ''' </summary>
        Private _ValidFrom As Date
        ''' <summary>
        ''' Nullable, so a row can have no end while ValidFrom always holds a value. Nothing here
        ''' checks that ValidUntil falls on or after ValidFrom.
        ''' </summary>
        Private _ValidUntil As Date?
        ''' <summary>
        ''' BalanceStart and BalanceEnd are independent Singles; this class does not compute one
        ''' from the other.
        ''' </summary>
        Private _BalanceStart As Single
        Private _BalanceEnd As Single
        Public Property WorkingShiftModelUID As Guid
            Get
                Return _WorkingShiftModelUID
            End Get
            Set(value As Guid)
                _WorkingShiftModelUID = value
            End Set
        End Property
        Public Property DefaultWorkingShiftModelUID As Guid
            Get
                Return _DefaultWorkingShiftModelUID
            End Get
            Set(value As Guid)
                _DefaultWorkingShiftModelUID = value
            End Set
        End Property

        Public Property DefaultWorkingShiftModel As EmployeesAdministration.Company.DefaultWorkingShiftModel
            Get
                Return _DefaultWorkingShiftModel
            End Get
            Set(value As EmployeesAdministration.Company.DefaultWorkingShiftModel)
                _DefaultWorkingShiftModel = value
            End Set
        End Property

        Public Property DefaultWorkingShiftModelTitle As String
            Get
                Return _DefaultWorkingShiftModelTitle
            End Get
            Set(value As String)
                _DefaultWorkingShiftModelTitle = value
            End Set
        End Property

        Public Property DefaultWorkingShiftModelDefaultAbsenceType As String
            Get
                Return _DefaultWorkingShiftModelDefaultAbsenceType
            End Get
            Set(value As String)
                _DefaultWorkingShiftModelDefaultAbsenceType = value
            End Set
        End Property

        Public Property DefaultWorkingShiftModelDefaultWorkingTimeType As String
            Get
                Return _DefaultWorkingShiftModelDefaultWorkingTimeType
            End Get
            Set(value As String)
                _DefaultWorkingShiftModelDefaultWorkingTimeType = value
            End Set
        End Property

        Public Property EmploymentUID As Guid
            Get
                Return _EmploymentUID
            End Get
            Set(value As Guid)
                _EmploymentUID = value
            End Set
        End Property

        Public Property ValidFrom As Date
            Get
                Return _ValidFrom
            End Get
            Set(value As Date)
                _ValidFrom = value
            End Set
        End Property

        ''' <summary>
        ''' Check HasValue before reading .Value, because reading .Value of Nothing throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Property ValidUntil As Date?
            Get
                Return _ValidUntil
            End Get
            Set(value As Date?)
                _ValidUntil = value
            End Set
        End Property

        Public Property BalanceStart As Single
            Get
                Return _BalanceStart
            End Get
            Set(value As Single)
                _BalanceStart = value
            End Set
        End Property

        Public Property BalanceEnd As Single
            Get
                Return _BalanceEnd
            End Get
            Set(value As Single)
                _BalanceEnd = value
            End Set
        End Property
    End Class
End Namespace
