' Holds one entry's data as a set of read/write properties over private fields, with no logic of
' its own. The two constructors set only the firm and user codes. Every other field starts at its
' language default until a caller assigns it. No property checks or links any other, so callers
' must keep the Has* flags consistent with the values they describe.
Option Explicit On
Option Strict On

Public Class Entry
    ''' <summary>
    ''' The members take the implicit values 0 to 6 in order, so an entry whose type is never set
    ''' reports wkBeUnknown.
    ''' </summary>
    Public Enum EEntryType
        wkBeUnknown
        wkBeFcUc
        wkBeUserData
        wkBeEmpty
        wkBeInvalid
        wkBeDamaged
        wkBeFilled

    End Enum
    Private mintFirmCode As Integer
    Private mintUserCode As Integer

    ''' <summary>
    ''' Left unset by both constructors, so it holds 0, which is wkBeUnknown.
    ''' </summary>
    Private meEntryType As EEntryType
    Private mbMaster As Boolean
    ''' <summary>
    ''' Each Has* flag stands beside its value field. Setting a value does not set its flag, and
    ''' clearing a flag does not reset the value.
    ''' </summary>
    Private mbHasLimitCounter As Boolean
    Private mintLimitCounter As Integer
    Private mbHasExpirationDate As Boolean
    ''' <summary>
    ''' Starts as an empty string rather than Nothing. It is stored as raw text with no parsing or
    ''' format check.
    ''' </summary>
    Private strExpirationDate As String = ""
    Private mbHasAddedData As Boolean
    ''' <summary>
    ''' Each High/Low pair is kept as two separate Integers. Nothing in this class combines or
    ''' splits them.
    ''' </summary>
    Private mintAddedDataHigh As Integer
    Private mintAddedDataLow As Integer
    Private mintUserDataHigh As Integer
    Private mintUserDataLow As Integer

    ''' <summary>
    ''' Assigns zero explicitly, which matches the default, so both constructors differ only in the
    ''' two codes.
    ''' </summary>
    Public Sub New()
        mintFirmCode = 0
        mintUserCode = 0
    End Sub
    Public Sub New(intFirmCode As Integer, intUserCode As Integer)
        mintFirmCode = intFirmCode
        mintUserCode = intUserCode
    End Sub
    ''' <summary>
    ''' This setter, like the others below, stores the given value unchanged, with no range check.
    ''' </summary>
    Public Property FirmCode() As Integer
        Get
            Return mintFirmCode
        End Get
        Set(ByVal Value As Integer)
            mintFirmCode = Value
        End Set
    End Property
    Public Property UserCode() As Integer
        Get
            Return mintUserCode
        End Get
        Set(ByVal Value As Integer)
            mintUserCode = Value
        End Set
    End Property
    Public Property EntryType() As EEntryType
        Get
            Return meEntryType
        End Get
        Set(ByVal Value As EEntryType)
            meEntryType = Value
        End Set
    End Property
    Public Property Master() As Boolean
        Get
            Return mbMaster
        End Get
        Set(ByVal Value As Boolean)
            mbMaster = Value
        End Set
    End Property
    Public Property HasLimitCounter() As Boolean
        Get
            Return mbHasLimitCounter
        End Get
        Set(ByVal Value As Boolean)
            mbHasLimitCounter = Value
        End Set
    End Property
    Public Property LimitCounter() As Integer
        Get
            Return mintLimitCounter
        End Get
        Set(ByVal Value As Integer)
            mintLimitCounter = Value
        End Set
    End Property
    Public Property HasExpirationDate() As Boolean
        Get
            Return mbHasExpirationDate
        End Get
        Set(ByVal Value As Boolean)
            mbHasExpirationDate = Value
        End Set
    End Property
    Public Property ExpirationDate() As String
        Get
            Return strExpirationDate
        End Get
        Set(ByVal Value As String)
            strExpirationDate = Value
        End Set
    End Property
    Public Property HasAddedData() As Boolean
        Get
            Return mbHasAddedData
        End Get
        Set(ByVal Value As Boolean)
            mbHasAddedData = Value
        End Set
    End Property
    Public Property AddedDataHigh() As Integer
        Get
            Return mintAddedDataHigh
        End Get
        Set(ByVal Value As Integer)
            mintAddedDataHigh = Value
        End Set
    End Property
    Public Property AddedDataLow() As Integer
        Get
            Return mintAddedDataLow
        End Get
        Set(ByVal Value As Integer)
            mintAddedDataLow = Value
        End Set
    End Property

    Public Property UserDataHigh() As Integer
        Get
            Return mintUserDataHigh
        End Get
        Set(ByVal Value As Integer)
            mintUserDataHigh = Value
        End Set
    End Property
    Public Property UserDataLow() As Integer
        Get
            Return mintUserDataLow
        End Get
        Set(ByVal Value As Integer)
            mintUserDataLow = Value
        End Set
    End Property

End Class
