' Holds one processor's WMI properties in typed fields. They are filled from a ManagementObject
' through Win32_ManagementObjectHelper, or set directly after the parameterless constructor.
' Numeric codes are stored in raw unsigned form, and the AsEnum properties at the end reinterpret
' those same fields as named enumerations without keeping state of their own. The wrappers carry
' XmlIgnore, so XML serialization writes only the raw numbers.
Option Explicit On
Option Strict On
<CLSCompliant(False)> Public Class Win32_Processor
    Inherits CIM_Processor


    ''' <summary>
    ''' Leaves every property at its default (0 or Nothing), giving the public parameterless
    ''' constructor that XmlSerializer requires.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Hands this instance, the source object and the Win32_Processor class selector to the shared
    ''' helper; any property the helper does not assign keeps its default.
    ''' </summary>
    Public Sub New(ByVal ManagementObject As System.Management.ManagementObject)
        MyBase.New()
        Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_Processor)
    End Sub
#Region " Properties "
    ''' <summary>
    ''' Raw architecture code; read ArchitectureAsEnum for the named value.
    ''' </summary>
    Private _Architecture As UInt16
    Public Property Architecture() As UInt16
        Get
            Return _Architecture
        End Get
        Set(ByVal Value As UInt16)
            _Architecture = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw status code, interpreted through CpuStatusEnum by CpuStatusAsEnum.
    ''' </summary>
    Private _CpuStatus As UInt16
    Public Property CpuStatus() As UInt16
        Get
            Return _CpuStatus
        End Get
        Set(ByVal Value As UInt16)
            _CpuStatus = Value
        End Set
    End Property

    Private _CurrentVoltage As UInt16
    Public Property CurrentVoltage() As UInt16
        Get
            Return _CurrentVoltage
        End Get
        Set(ByVal Value As UInt16)
            _CurrentVoltage = Value
        End Set
    End Property

    Private _ExtClock As UInt32
    Public Property ExtClock() As UInt32
        Get
            Return _ExtClock
        End Get
        Set(ByVal Value As UInt32)
            _ExtClock = Value
        End Set
    End Property

    Private _L2CacheSize As UInt32
    Public Property L2CacheSize() As UInt32
        Get
            Return _L2CacheSize
        End Get
        Set(ByVal Value As UInt32)
            _L2CacheSize = Value
        End Set
    End Property

    Private _L2CacheSpeed As UInt32
    Public Property L2CacheSpeed() As UInt32
        Get
            Return _L2CacheSpeed
        End Get
        Set(ByVal Value As UInt32)
            _L2CacheSpeed = Value
        End Set
    End Property

    Private _L3CacheSize As UInt32
    Public Property L3CacheSize() As UInt32
        Get
            Return _L3CacheSize
        End Get
        Set(ByVal Value As UInt32)
            _L3CacheSize = Value
        End Set
    End Property

    Private _L3CacheSpeed As UInt32
    Public Property L3CacheSpeed() As UInt32
        Get
            Return _L3CacheSpeed
        End Get
        Set(ByVal Value As UInt32)
            _L3CacheSpeed = Value
        End Set
    End Property

    Private _Level As UInt16
    Public Property Level() As UInt16
        Get
            Return _Level
        End Get
        Set(ByVal Value As UInt16)
            _Level = Value
        End Set
    End Property

    Private _Manufacturer As String
    Public Property Manufacturer() As String
        Get
            Return _Manufacturer
        End Get
        Set(ByVal Value As String)
            _Manufacturer = Value
        End Set
    End Property

    Private _NumberOfCores As UInt32
    Public Property NumberOfCores() As UInt32
        Get
            Return _NumberOfCores
        End Get
        Set(ByVal Value As UInt32)
            _NumberOfCores = Value
        End Set
    End Property

    Private _NumberOfLogicalProcessors As UInt32
    Public Property NumberOfLogicalProcessors() As UInt32
        Get
            Return _NumberOfLogicalProcessors
        End Get
        Set(ByVal Value As UInt32)
            _NumberOfLogicalProcessors = Value
        End Set
    End Property

    Private _ProcessorId As String
    Public Property ProcessorId() As String
        Get
            Return _ProcessorId
        End Get
        Set(ByVal Value As String)
            _ProcessorId = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw type code; ProcessorTypeAsEnum maps 1 to 6 onto ProcessorTypeEnum, and 0 has no named
    ''' member.
    ''' </summary>
    Private _ProcessorType As UInt16
    Public Property ProcessorType() As UInt16
        Get
            Return _ProcessorType
        End Get
        Set(ByVal Value As UInt16)
            _ProcessorType = Value
        End Set
    End Property

    Private _Revision As UInt16
    Public Property Revision() As UInt16
        Get
            Return _Revision
        End Get
        Set(ByVal Value As UInt16)
            _Revision = Value
        End Set
    End Property

    Private _SocketDesignation As String
    Public Property SocketDesignation() As String
        Get
            Return _SocketDesignation
        End Get
        Set(ByVal Value As String)
            _SocketDesignation = Value
        End Set
    End Property

    Private _Version As String
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(ByVal Value As String)
            _Version = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw voltage code whose enum members are the single bits 1, 2 and 4.
    ''' </summary>
    Private _VoltageCaps As UInt32
    Public Property VoltageCaps() As UInt32
        Get
            Return _VoltageCaps
        End Get
        Set(ByVal Value As UInt32)
            _VoltageCaps = Value
        End Set
    End Property
#End Region
#Region " Enumerations "
    ''' <summary>
    ''' Codes 4, 7 and 8 have no member; CType still converts them, so ArchitectureAsEnum returns
    ''' the bare number, e.g. 12 reads back as 12 rather than raising an error.
    ''' </summary>
    Public Enum ArchitectureEnum As UInt16
        x86 = 0
        MIPS = 1
        Alpha = 2
        PowerPC = 3
        ARM = 5
        Itanium_based_systems = 6
        x64 = 9
    End Enum

    ''' <summary>
    ''' Values 5 and 6 are named only as reserved placeholders, so every code from 0 to 7 has a
    ''' member.
    ''' </summary>
    Public Enum CpuStatusEnum As UInt16
        Unknown = 0
        CPU_Enabled = 1
        CPU_Disabled_By_User_Via_BIOS_Setup = 2
        CPU_Disabled_By_BIOS_POST_Error = 3
        CPU_Is_Idle = 4
        Reserved5 = 5
        Reserved6 = 6
        Other = 7
    End Enum

    Public Enum ProcessorTypeEnum As UInt16
        Other = 1
        Unknown = 2
        Central_Processor = 3
        Math_Processor = 4
        DSP_Processor = 5
        Video_Processor = 6
    End Enum

    ''' <summary>
    ''' Members are single bits but the enum has no Flags attribute, so a stored value of 3 converts
    ''' to an unnamed enum value whose ToString is "3", not a list of names.
    ''' </summary>
    Public Enum VoltageCapsEnum As UInt32
        _5_volts = 1
        _3_3_volts = 2
        _2_9_volts = 4
    End Enum
#End Region
#Region " Enumeration-Wrappers "
    ''' <summary>
    ''' The enum wrappers keep no state: each getter casts the raw field and each setter writes back
    ''' through the raw property, so both views always agree.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property ArchitectureAsEnum() As ArchitectureEnum
        Get
            Return CType(Architecture, ArchitectureEnum)
        End Get
        Set(ByVal Value As ArchitectureEnum)
            Architecture = CType(Value, UInt16)
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps this duplicate view out of serialized XML; CpuStatus carries the value.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property CpuStatusAsEnum() As CpuStatusEnum
        Get
            Return CType(CpuStatus, CpuStatusEnum)
        End Get
        Set(ByVal Value As CpuStatusEnum)
            CpuStatus = CType(Value, UInt16)
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> Public Property ProcessorTypeAsEnum() As ProcessorTypeEnum
        Get
            Return CType(ProcessorType, ProcessorTypeEnum)
        End Get
        Set(ByVal Value As ProcessorTypeEnum)
            ProcessorType = CType(Value, UInt16)
        End Set
    End Property

    ''' <summary>
    ''' Reading VoltageCaps = 6 yields VoltageCapsEnum 6, which matches no member; test single bits
    ''' with And instead, e.g. (6 And 2) = 2 shows _3_3_volts is set.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property VoltageCapsAsEnum() As VoltageCapsEnum
        Get
            Return CType(VoltageCaps, VoltageCapsEnum)
        End Get
        Set(ByVal Value As VoltageCapsEnum)
            VoltageCaps = CType(Value, UInt32)
        End Set
    End Property
#End Region
End Class
