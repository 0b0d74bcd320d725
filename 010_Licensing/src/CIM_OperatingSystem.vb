' Describes an operating system as a flat set of stored properties on top of CIM_LogicalElement.
' These cover identity strings, time zone and clock values, memory and paging sizes, process and
' user counts, a numeric OS type code and a version string. Each property is a plain field
' accessor with no validation, conversion or dependency on other properties. Totals and free
' amounts are therefore never checked against each other. OSTypeAsEnum gives a typed view of the
' stored OSType code and is left out of XML, so only the number is serialized.
Imports System.Data.SqlClient
Imports Newtonsoft.Json


<CLSCompliant(False)> Public Class CIM_OperatingSystem

    Inherits CIM_LogicalElement

    ''' <summary>
    ''' Codes run from 0 to 62 with no gaps. An OSType above 62 has no name here, but it still reads
    ''' back through OSTypeAsEnum as an unnamed value instead of failing.
    ''' </summary>
    Public Enum OSTypeEnum As UShort
        Unknown = 0
        Other = 1
        Mac_OS = 2
        ATT_UNIX = 3
        DGUX = 4
        DECNT = 5
        Digital_UNIX = 6
        Open_VMS = 7
        HP_UX = 8
        AIX = 9
        MVS = 10
        OS400 = 11
        OS_2 = 12
        Microsoft_Virtual_Machine_VM_for_Java = 13
        MSDOS = 14
        Windows_3_x = 15
        Windows_95 = 16
        Windows_98 = 17
        Windows_NT = 18
        Windows_CE = 19
        NCR_3000 = 20
        NetWare = 21
        OSF = 22
        DC_OS = 23
        Reliant_UNIX = 24
        SCO_UnixWare = 25
        SCO_OpenServer = 26
        Sequent = 27
        IRIX = 28
        Solaris = 29
        SunOS = 30
        U6000 = 31
        A_Series = 32
        Tandem_NSK = 33
        Tandem_NT = 34
        BS2000_OSD = 35
        Linux = 36
        Lynx = 37
        Xenix = 38
        VM_ESA = 39
        Interactive_UNIX = 40
        BSD_UNIX = 41
        FreeBSD = 42
        NetBSD = 43
        GNU_Hurd = 44
        Mac_OS_9 = 45
        Mach_Kernel = 46
        Inferno = 47
        QNX = 48
        EPOC = 49
        IxWorks = 50
        VxWorks = 51
        MiNT = 52
        BeOS = 53
        HP_MPE = 54
        NEXTSTEP = 55
        Palm_OS = 56
        Rhapsody = 57
        Windows_2000 = 58
        Dedicated = 59
        OS_390 = 60
        VSE = 61
        TPF = 62
    End Enum

    ''' <summary>
    ''' Identity strings. Nothing here fills them in or requires them, so they stay Nothing until
    ''' set.
    ''' </summary>
    Private _CreationClassName As String
    Private _CSCreationClassName As String
    Private _CSName As String
    ''' <summary>
    ''' Signed, so negative values can be held. The only limits are Short's own, -32768 to 32767.
    ''' </summary>
    Private _CurrentTimeZone As Short
    Private _Distributed As Boolean
    ''' <summary>
    ''' Memory and paging amounts are ULong, so they cannot be negative. No unit conversion happens
    ''' here; values are returned exactly as set.
    ''' </summary>
    Private _FreePhysicalMemory As ULong
    Private _FreeSpaceInPagingFiles As ULong
    Private _FreeVirtualMemory As ULong
    ''' <summary>
    ''' Date is a value type, so an unset LastBootUpTime or LocalDateTime reads as Date.MinValue
    ''' rather than Nothing. Neither is adjusted by CurrentTimeZone anywhere in this class.
    ''' </summary>
    Private _LastBootUpTime As Date
    Private _LocalDateTime As Date
    ''' <summary>
    ''' Counts are UInteger. NumberOfProcesses is not checked against MaxNumberOfProcesses, and
    ''' NumberOfUsers is not checked against NumberOfLicensedUsers.
    ''' </summary>
    Private _MaxNumberOfProcesses As UInteger
    Private _MaxProcessMemorySize As ULong
    Private _NumberOfLicensedUsers As UInteger
    Private _NumberOfProcesses As UInteger
    Private _NumberOfUsers As UInteger
    Private _OSType As UShort
    Private _OtherTypeDescription As String
    ''' <summary>
    ''' SizeStoredInPagingFiles and TotalSwapSpaceSize are separate stored values. Neither is
    ''' derived from the other or from FreeSpaceInPagingFiles.
    ''' </summary>
    Private _SizeStoredInPagingFiles As ULong
    Private _TotalSwapSpaceSize As ULong
    Private _TotalVirtualMemorySize As ULong
    Private _TotalVisibleMemorySize As ULong
    Private _Version As String


    Public Property CreationClassName As String
        Set(value As String)
            _CreationClassName = value
        End Set
        Get
            Return _CreationClassName
        End Get
    End Property

    Public Property CSCreationClassName As String
        Set(value As String)
            _CSCreationClassName = value
        End Set
        Get
            Return _CSCreationClassName
        End Get
    End Property

    Public Property CSName As String
        Set(value As String)
            _CSName = value
        End Set
        Get
            Return _CSName
        End Get
    End Property

    Public Property CurrentTimeZone As Short
        Set(value As Short)
            _CurrentTimeZone = value
        End Set
        Get
            Return _CurrentTimeZone
        End Get
    End Property

    Public Property Distributed As Boolean
        Set(value As Boolean)
            _Distributed = value
        End Set
        Get
            Return _Distributed
        End Get
    End Property

    Public Property FreePhysicalMemory As ULong
        Set(value As ULong)
            _FreePhysicalMemory = value
        End Set
        Get
            Return _FreePhysicalMemory
        End Get
    End Property

    Public Property FreeSpaceInPagingFiles As ULong
        Set(value As ULong)
            _FreeSpaceInPagingFiles = value
        End Set
        Get
            Return _FreeSpaceInPagingFiles
        End Get
    End Property

    Public Property FreeVirtualMemory As ULong
        Set(value As ULong)
            _FreeVirtualMemory = value
        End Set
        Get
            Return _FreeVirtualMemory
        End Get
    End Property

    Public Property LastBootUpTime As Date
        Set(value As Date)
            _LastBootUpTime = value
        End Set
        Get
            Return _LastBootUpTime
        End Get
    End Property

    Public Property LocalDateTime As Date
        Set(value As Date)
            _LocalDateTime = value
        End Set
        Get
            Return _LocalDateTime
        End Get
    End Property

    Public Property MaxNumberOfProcesses As UInteger
        Set(value As UInteger)
            _MaxNumberOfProcesses = value
        End Set
        Get
            Return _MaxNumberOfProcesses
        End Get
    End Property

    Public Property MaxProcessMemorySize As ULong
        Set(value As ULong)
            _MaxProcessMemorySize = value
        End Set
        Get
            Return _MaxProcessMemorySize
        End Get
    End Property

    Public Property NumberOfLicensedUsers As UInteger
        Set(value As UInteger)
            _NumberOfLicensedUsers = value
        End Set
        Get
            Return _NumberOfLicensedUsers
        End Get
    End Property

    Public Property NumberOfProcesses As UInteger
        Set(value As UInteger)
            _NumberOfProcesses = value
        End Set
        Get
            Return _NumberOfProcesses
        End Get
    End Property

    Public Property NumberOfUsers As UInteger
        Set(value As UInteger)
            _NumberOfUsers = value
        End Set
        Get
            Return _NumberOfUsers
        End Get
    End Property

    Public Property OSType As UShort
        Set(value As UShort)
            _OSType = value
        End Set
        Get
            Return _OSType
        End Get
    End Property
    ''' <summary>
    ''' Kept out of XML, so the numeric OSType is the only serialized form. Both directions pass
    ''' through OSType, so setting Linux stores 36 and a stored 36 reads back as Linux.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property OSTypeAsEnum As OSTypeEnum
        Set(value As OSTypeEnum)
            Me.OSType = value
        End Set
        Get
            Return Me.OSType
        End Get
    End Property

    ''' <summary>
    ''' Free text kept apart from OSType. It is neither cleared nor required when OSType is Other
    ''' (1).
    ''' </summary>
    Public Property OtherTypeDescription As String
        Set(value As String)
            _OtherTypeDescription = value
        End Set
        Get
            Return _OtherTypeDescription
        End Get
    End Property

    Public Property SizeStoredInPagingFiles As ULong
        Set(value As ULong)
            _SizeStoredInPagingFiles = value
        End Set
        Get
            Return _SizeStoredInPagingFiles
        End Get
    End Property

    Public Property TotalSwapSpaceSize As ULong
        Set(value As ULong)
            _TotalSwapSpaceSize = value
        End Set
        Get
            Return _TotalSwapSpaceSize
        End Get
    End Property

    Public Property TotalVirtualMemorySize As ULong
        Set(value As ULong)
            _TotalVirtualMemorySize = value
        End Set
        Get
            Return _TotalVirtualMemorySize
        End Get
    End Property

    Public Property TotalVisibleMemorySize As ULong
        Set(value As ULong)
            _TotalVisibleMemorySize = value
        End Set
        Get
            Return _TotalVisibleMemorySize
        End Get
    End Property


    ''' <summary>
    ''' Stored as a string with no parsing, so any version format is accepted unchanged.
    ''' </summary>
    Public Property Version As String
        Set(value As String)
            _Version = value
        End Set
        Get
            Return _Version
        End Get
    End Property

End Class
