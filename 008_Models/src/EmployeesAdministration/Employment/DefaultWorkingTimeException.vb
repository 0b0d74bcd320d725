' Describes an exception to an employment's default working time. It holds a date range, the
' weekdays and time windows it covers, how the default is adapted and with which priority, and
' optional filters on workplace, activity, time type and time-span category, group or span. Each
' reference appears as a nullable key next to a display string, and several enum values also have
' a string form. Every such pair is stored independently, so nothing here keeps key and text, or
' enum and string, in agreement. All properties are pass-through, with no validation.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employment
''' <summary>
''' Modelclass symbolizes a default working time exception
''' </summary>
Public Class DefaultWorkingTimeException

#Region "Declarations"

    'Attributes
    Private _DefaultWorkingTimeExceptionUID As Guid
    Private _EmploymentUID As Guid
    ''' <summary>
    ''' Nullable, so Nothing means no workplace is set. Workplace below holds its text and is not
    ''' refreshed when this key changes.
    ''' </summary>
    Private _WorkplaceUID As Nullable(Of Guid)
    Private _Workplace As String
    ''' <summary>
    ''' Activity and time type follow the same pattern as the workplace: an optional key plus a
    ''' separate display string.
    ''' </summary>
    Private _ActivityUID As Nullable(Of Guid)
    Private _Activity As String
    Private _TimeTypeUID As Nullable(Of Guid)
    Private _TimeType As String
    ''' <summary>
    ''' Start is a non-nullable Date and always has a value, while End may be Nothing. No check
    ''' keeps End on or after Start.
    ''' </summary>
    Private _Start As Date
    Private _End As Nullable(Of Date)
    ''' <summary>
    ''' Restpause in minutes
    ''' </summary>
    Private _RemainingWorkingTimePause As Double
    Private _Title As String
    Private _AdaptionMethod As MitarbeiterSollzeitenAusnahmeEnum
    ''' <summary>
    ''' A plain Integer with no range or uniqueness check; nothing in this class compares priorities
    ''' between exceptions.
    ''' </summary>
    Private _Priority As Integer
    ''' <summary>
    ''' Default working time in hours
    ''' </summary>
    Private _DefaultHours As Double
    ''' <summary>
    ''' Day totals are Double, so fractional days such as 0.5 can be stored. Hour and day totals are
    ''' not derived from one another.
    ''' </summary>
    Private _DefaultDays As Double
    ''' <summary>
    ''' Absence working time in hours
    ''' </summary>
    Private _DefaultAbsenceHours As Double
    Private _DefaultAbsenceDays As Double
    ''' <summary>
    ''' Seven independent weekday flags. Any combination can be stored, including none, and they are
    ''' not derived from Start or End.
    ''' </summary>
    Private _Monday As Boolean
    Private _Tuesday As Boolean
    Private _Wednesday As Boolean
    Private _Thursday As Boolean
    Private _Friday As Boolean
    Private _Saturday As Boolean
    Private _Sunday As Boolean
    ''' <summary>
    ''' From/Until and the remaining-working-time window are two separate nullable time-of-day
    ''' pairs. Either end of each may be Nothing, and an Until earlier than its From is not
    ''' rejected.
    ''' </summary>
    Private _From As Nullable(Of TimeSpan)
    Private _Until As Nullable(Of TimeSpan)
    Private _RemainingWorkingTimeFrom As Nullable(Of TimeSpan)
    Private _RemainingWorkingTimeUntil As Nullable(Of TimeSpan)
    ''' <summary>
    ''' The enum and its string form are separate fields, so setting TimestampState does not update
    ''' TimestampStateAsString. The same holds for CreatePlans and CreatePlansAsString.
    ''' </summary>
    Private _TimestampState As ZeitenStatusEinsatz
    Private _TimestampStateAsString As String
    Private _CreatePlans As SollzeitenAusnahmeEinsatzErzeugenEnum
    Private _CreatePlansAsString As String
    Private _Note As String
    ''' <summary>
    ''' Three filter triples follow, for the time-span category, the time-span group and the time
    ''' span itself, each made of an operator, an optional key and a display string. The operator is
    ''' stored even when its key is Nothing.
    ''' </summary>
    Private _TimeSpanCategoryOperator As OperatorEnum
    Private _TimeSpanCategoryUID As Nullable(Of Guid)
    Private _TimeSpanCategory As String
    Private _TimeSpanGroupOperator As OperatorEnum
    ''' <summary>
    ''' The field and property spell it TimeSpanGroupyUID; any code that binds by name must use that
    ''' exact spelling.
    ''' </summary>
    Private _TimeSpanGroupyUID As Nullable(Of Guid)
    Private _TimeSpanGroup As String
    Private _TimeSpanOperator As OperatorEnum
    Private _TimeSpanUID As Nullable(Of Guid)
    Private _TimeSpan As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Identifies this exception record. It is distinct from EmploymentUID, which names the
    ''' employment the exception belongs to; both are non-nullable Guids.
    ''' </summary>
    Public Property DefaultWorkingTimeExceptionUID() As Guid
        Get
            Return _DefaultWorkingTimeExceptionUID
        End Get
        Set(ByVal value As Guid)
            _DefaultWorkingTimeExceptionUID = value
        End Set
    End Property

    Public Property EmploymentUID() As Guid
        Get
            Return _EmploymentUID
        End Get
        Set(ByVal value As Guid)
            _EmploymentUID = value
        End Set
    End Property

    Public Property WorkplaceUID() As Nullable(Of Guid)
        Get
            Return _WorkplaceUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _WorkplaceUID = value
        End Set
    End Property

    Public Property Workplace() As String
        Get
            Return _Workplace
        End Get
        Set(ByVal value As String)
            _Workplace = value
        End Set
    End Property

    Public Property ActivityUID() As Nullable(Of Guid)
        Get
            Return _ActivityUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _ActivityUID = value
        End Set
    End Property

    Public Property Activity() As String
        Get
            Return _Activity
        End Get
        Set(ByVal value As String)
            _Activity = value
        End Set
    End Property

    Public Property TimeTypeUID() As Nullable(Of Guid)
        Get
            Return _TimeTypeUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _TimeTypeUID = value
        End Set
    End Property

    Public Property TimeType() As String
        Get
            Return _TimeType
        End Get
        Set(ByVal value As String)
            _TimeType = value
        End Set
    End Property

    Public Property Start() As Date
        Get
            Return _Start
        End Get
        Set(ByVal value As Date)
            _Start = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets escape the keyword End in the declaration; member access such as item.End works
    ''' without them.
    ''' </summary>
    Public Property [End]() As Nullable(Of Date)
        Get
            Return _End
        End Get
        Set(ByVal value As Nullable(Of Date))
            _End = value
        End Set
    End Property

    ''' <summary>
    ''' The pause is in minutes while the totals below are in hours, so a 30-minute pause is 30 here
    ''' but 0.5 when combined with DefaultHours.
    ''' </summary>
    Public Property RemainingWorkingTimePause() As Double
        Get
            Return _RemainingWorkingTimePause
        End Get
        Set(ByVal value As Double)
            _RemainingWorkingTimePause = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the enum value. This class applies no adaptation itself, so the effect of each
    ''' member is defined by the code that reads it.
    ''' </summary>
    Public Property AdaptionMethod() As MitarbeiterSollzeitenAusnahmeEnum
        Get
            Return _AdaptionMethod
        End Get
        Set(ByVal value As MitarbeiterSollzeitenAusnahmeEnum)
            _AdaptionMethod = value
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Return _Priority
        End Get
        Set(ByVal value As Integer)
            _Priority = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultHours and DefaultAbsenceHours are independent Doubles. For example, 7.5 hours of
    ''' default time and 2.0 hours of absence are stored as given, with no sum or difference kept
    ''' here.
    ''' </summary>
    Public Property DefaultHours() As Double
        Get
            Return _DefaultHours
        End Get
        Set(ByVal value As Double)
            _DefaultHours = value
        End Set
    End Property

    Public Property DefaultDays() As Double
        Get
            Return _DefaultDays
        End Get
        Set(ByVal value As Double)
            _DefaultDays = value
        End Set
    End Property

    Public Property DefaultAbsenceHours() As Double
        Get
            Return _DefaultAbsenceHours
        End Get
        Set(ByVal value As Double)
            _DefaultAbsenceHours = value
        End Set
    End Property

    Public Property DefaultAbsenceDays() As Double
        Get
            Return _DefaultAbsenceDays
        End Get
        Set(ByVal value As Double)
            _DefaultAbsenceDays = value
        End Set
    End Property

    Public Property Monday() As Boolean
        Get
            Return _Monday
        End Get
        Set(ByVal value As Boolean)
            _Monday = value
        End Set
    End Property

    Public Property Tuesday() As Boolean
        Get
            Return _Tuesday
        End Get
        Set(ByVal value As Boolean)
            _Tuesday = value
        End Set
    End Property

    Public Property Wednesday() As Boolean
        Get
            Return _Wednesday
        End Get
        Set(ByVal value As Boolean)
            _Wednesday = value
        End Set
    End Property

    Public Property Thursday() As Boolean
        Get
            Return _Thursday
        End Get
        Set(ByVal value As Boolean)
            _Thursday = value
        End Set
    End Property

    Public Property Friday() As Boolean
        Get
            Return _Friday
        End Get
        Set(ByVal value As Boolean)
            _Friday = value
        End Set
    End Property

    Public Property Saturday() As Boolean
        Get
            Return _Saturday
        End Get
        Set(ByVal value As Boolean)
            _Saturday = value
        End Set
    End Property

    Public Property Sunday() As Boolean
        Get
            Return _Sunday
        End Get
        Set(ByVal value As Boolean)
            _Sunday = value
        End Set
    End Property

    Public Property From() As Nullable(Of System.TimeSpan)
        Get
            Return _From
        End Get
        Set(ByVal value As Nullable(Of System.TimeSpan))
            _From = value
        End Set
    End Property

    Public Property Until() As Nullable(Of System.TimeSpan)
        Get
            Return _Until
        End Get
        Set(ByVal value As Nullable(Of System.TimeSpan))
            _Until = value
        End Set
    End Property

    ''' <summary>
    ''' This pair sits alongside RemainingWorkingTimePause for the remaining working time. None of
    ''' the three is computed from the others or from From and Until.
    ''' </summary>
    Public Property RemainingWorkingTimeFrom() As Nullable(Of System.TimeSpan)
        Get
            Return _RemainingWorkingTimeFrom
        End Get
        Set(ByVal value As Nullable(Of System.TimeSpan))
            _RemainingWorkingTimeFrom = value
        End Set
    End Property

    Public Property RemainingWorkingTimeUntil() As Nullable(Of System.TimeSpan)
        Get
            Return _RemainingWorkingTimeUntil
        End Get
        Set(ByVal value As Nullable(Of System.TimeSpan))
            _RemainingWorkingTimeUntil = value
        End Set
    End Property

    Public Property TimestampState() As ZeitenStatusEinsatz
        Get
            Return _TimestampState
        End Get
        Set(ByVal value As ZeitenStatusEinsatz)
            _TimestampState = value
        End Set
    End Property

    Public Property TimestampStateAsString() As String
        Get
            Return _TimestampStateAsString
        End Get
        Set(ByVal value As String)
            _TimestampStateAsString = value
        End Set
    End Property

    Public Property CreatePlans() As SollzeitenAusnahmeEinsatzErzeugenEnum
        Get
            Return _CreatePlans
        End Get
        Set(ByVal value As SollzeitenAusnahmeEinsatzErzeugenEnum)
            _CreatePlans = value
        End Set
    End Property

    Public Property CreatePlansAsString() As String
        Get
            Return _CreatePlansAsString
        End Get
        Set(ByVal value As String)
            _CreatePlansAsString = value
        End Set
    End Property

    ''' <summary>
    ''' Comment
    ''' </summary>
    ''' <remarks>MA_SOLL_SOLL_NOTIZ</remarks>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            _Note = value
        End Set
    End Property

    Public Property TimeSpanCategoryOperator() As OperatorEnum
        Get
            Return _TimeSpanCategoryOperator
        End Get
        Set(ByVal value As OperatorEnum)
            _TimeSpanCategoryOperator = value
        End Set
    End Property

    Public Property TimeSpanCategoryUID() As Nullable(Of Guid)
        Get
            Return _TimeSpanCategoryUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _TimeSpanCategoryUID = value
        End Set
    End Property

    Public Property TimeSpanCategory() As String
        Get
            Return _TimeSpanCategory
        End Get
        Set(ByVal value As String)
            _TimeSpanCategory = value
        End Set
    End Property

    Public Property TimeSpanGroupOperator() As OperatorEnum
        Get
            Return _TimeSpanGroupOperator
        End Get
        Set(ByVal value As OperatorEnum)
            _TimeSpanGroupOperator = value
        End Set
    End Property

    Public Property TimeSpanGroupyUID() As Nullable(Of Guid)
        Get
            Return _TimeSpanGroupyUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _TimeSpanGroupyUID = value
        End Set
    End Property

    Public Property TimeSpanGroup() As String
        Get
            Return _TimeSpanGroup
        End Get
        Set(ByVal value As String)
            _TimeSpanGroup = value
        End Set
    End Property

    Public Property TimeSpanOperator() As OperatorEnum
        Get
            Return _TimeSpanOperator
        End Get
        Set(ByVal value As OperatorEnum)
            _TimeSpanOperator = value
        End Set
    End Property

    Public Property TimeSpanUID() As Nullable(Of Guid)
        Get
            Return _TimeSpanUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _TimeSpanUID = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the time span's display text as a String, not a System.TimeSpan value; the time-of-day
    ''' properties above name System.TimeSpan in full.
    ''' </summary>
    Public Property TimeSpan() As String
        Get
            Return _TimeSpan
        End Get
        Set(ByVal value As String)
            _TimeSpan = value
        End Set
    End Property

#End Region

End Class

End Namespace
