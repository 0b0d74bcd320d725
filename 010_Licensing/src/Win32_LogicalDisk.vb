' Win32_LogicalDisk; CIM Version 2.7.0 / Win32 Version 10.0.18362.0

Imports System.Management

''' <summary>
''' Public members use UInt32, which is not CLS-compliant, so the class opts out of the compliance
''' check.
''' </summary>
<CLSCompliant(False)>
Public Class Win32_LogicalDisk
    Inherits CIM_LogicalDisk


    ' constructors ----------------------------------------------------------------------
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Fills every property from a WMI Win32_LogicalDisk object through the shared helper. An
    ''' object of another class raises ArgumentException before anything is copied. Any other error
    ''' is shown in a message box, and construction goes on with whatever was copied up to that
    ''' point.
    ''' </summary>
    Public Sub New(ManagementObject As ManagementObject)
        Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_LogicalDisk)

        ' Stored only here, after the copy, because Chkdsk, ExcludeFromAutochk and ScheduleAutoChk
        ' invoke WMI methods on it. An instance made with the parameterless constructor has no
        ' object, so it cannot call them.
        Me._ManagementObject = ManagementObject
    End Sub


    ' keys ------------------------------------------------------------------------------
    ' (inherited)


    ' methods ---------------------------------------------------------------------------

    ' ##    Wert Konstante                           Beschreibung
    ' --    ---- --------                            -----------
    ' OK     0   ChkdskCompleted                     No problems were found.
    ' [X]    1   LockedAndScheduledOnReboot          The chkdsk was canceled because the volume is locked and scheduled for a system restart.
    ' ##     2   UnknownFileSystem                   The file system is not recognized.
    ' ##     3 ! UnknownError                        There was an unknown error.
    Public Enum ChkdskReturnCodeEnum
        ''' <summary>
        ''' These are the WMI method's return codes. Any other number converts to an unnamed member
        ''' rather than failing.
        ''' </summary>
        ChkdskCompleted = 0
        LockedAndScheduledOnReboot = 1
        UnknownFileSystem = 2
        UnknownError = 3
    End Enum

    ''' <summary>
    ''' Arguments are passed by position, so their order must stay FixErrors, VigorousIndexCheck,
    ''' SkipFolderCycle, ForceDismount, RecoverBadSectors, OKToRunAtBootUp.
    ''' </summary>
    Public Function Chkdsk(FixErrors As Boolean, VigorousIndexCheck As Boolean, SkipFolderCycle As Boolean, ForceDismount As Boolean, RecoverBadSectors As Boolean, OKToRunAtBootUp As Boolean) As ChkdskReturnCodeEnum
        ' InvokeMethod returns an Object holding the method's return value, and it is converted to
        ' the enum implicitly. This relies on Option Strict being off.
        Return _ManagementObject.InvokeMethod("Chkdsk", {FixErrors, VigorousIndexCheck, SkipFolderCycle, ForceDismount, RecoverBadSectors, OKToRunAtBootUp})
    End Function

    ' ##    Wert Konstante                           Beschreibung
    ' --    ---- --------                            -----------
    ' OK     0   Success                             The method was successful.
    ' [X]    1   RemoteDrive                         The drive is a remote drive.
    ' [X]    2   RemovableDrive                      The drive is a removable drive.
    ' [X]    3   DriveNotRootDirectory               The drive is not a root directory.
    ' ##     4 ! UnknownDrive                        The drive is unknown.
    Public Enum ExcludeFromAutochkReturnCodeEnum
        ''' <summary>
        ''' Each member has an explicit value, so reordering members does not change the mapping to
        ''' the WMI codes.
        ''' </summary>
        Success = 0
        RemoteDrive = 1
        RemovableDrive = 2
        DriveNotRootDirectory = 3
        UnknownDrive = 4
    End Enum

    Public Function ExcludeFromAutochk(LogicalDisk As String()) As ExcludeFromAutochkReturnCodeEnum
        ' The braces wrap the whole array as one argument. Passing LogicalDisk alone would let the
        ' String array stand in for the Object array, which would send each drive as a separate
        ' parameter.
        Return _ManagementObject.InvokeMethod("ExcludeFromAutochk", {LogicalDisk})
    End Function

    ' ##    Wert Konstante                           Beschreibung
    ' --    ---- --------                            -----------
    ' OK     0   NoError                             The specified drives have been scheduled for autochk.
    ' [X]    1   RemoteDrive                         The drive is a remote drive.
    ' [X]    2   RemovableDrive                      The drive is a removable drive.
    ' [X]    3   DriveNotRootDirectory               The drive is not a root directory.
    ' ##     4 ! UnknownDrive                        The drive is unknown.
    Public Enum ScheduleAutoChkReturnCodeEnum
        NoError = 0
        RemoteDrive = 1
        RemovableDrive = 2
        DriveNotRootDirectory = 3
        UnknownDrive = 4
    End Enum

    Public Function ScheduleAutoChk(LogicalDisk As String()) As ScheduleAutoChkReturnCodeEnum
        ' This uses the same single-argument wrapping as ExcludeFromAutochk, so the whole drive
        ' list reaches the WMI method as its one parameter.
        Return _ManagementObject.InvokeMethod("ScheduleAutoChk", {LogicalDisk})
    End Function


    ' type specific properties ----------------------------------------------------------

    Private _ManagementObject As ManagementObject

    ''' <summary>
    ''' Like every property in this class, this one is set by name from the WMI property of the same
    ''' name. Renaming it makes the copy fail with a message box and leaves the remaining properties
    ''' unset.
    ''' </summary>
    Private _Compressed As Boolean
    Public Property Compressed As Boolean
        Get
            Return _Compressed
        End Get
        Set(ByVal value As Boolean)
            _Compressed = value
        End Set
    End Property

    ' ##    Wert Konstante            Beschreibung
    ' --    ---- --------             -----------
    ' OK     0   Unknown              Unknown
    ' X      1   NoRootDirectory      No root directory
    ' X      2   RemovableDisk        Removable disk
    ' X      3   LocalDisk            Local disk
    ' X      4   NetworkDrive         Network drive
    ' X      5   CompactDisc          Compact disc
    ' X      6   RAMDisk              RAM disk
    Private _DriveType As UInt32
    ''' <summary>
    ''' Kept as the raw UInt32 so the value copied from WMI fits without conversion. This number is
    ''' also what XML serialization writes.
    ''' </summary>
    Public Property DriveType As UInt32
        Get
            Return _DriveType
        End Get
        Set(ByVal value As UInt32)
            _DriveType = value
        End Set
    End Property
    ''' <summary>
    ''' Excluded from XML so the drive type is not written twice; DriveType alone carries it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property DriveTypeAsEnum As DriveTypeEnum
        Get
            ' DirectCast does no range check, so a reported 7 comes back as an unnamed
            ' DriveTypeEnum value, not as an error.
            Return DirectCast(Me.DriveType, DriveTypeEnum)
        End Get
        Set(value As DriveTypeEnum)
            Me.DriveType = value
        End Set
    End Property
    ''' <summary>
    ''' The underlying type matches DriveType, so conversion in both directions loses nothing.
    ''' </summary>
    Public Enum DriveTypeEnum As UInt32
        Unknown = 0
        NoRootDirectory = 1
        RemovableDisk = 2
        LocalDisk = 3
        NetworkDrive = 4
        CompactDisc = 5
        RAMDisk = 6
    End Enum

    Private _FileSystem As String
    Public Property FileSystem As String
        Get
            Return _FileSystem
        End Get
        Set(ByVal value As String)
            _FileSystem = value
        End Set
    End Property

    Private _MaximumComponentLength As UInt32
    Public Property MaximumComponentLength As UInt32
        Get
            Return _MaximumComponentLength
        End Get
        Set(ByVal value As UInt32)
            _MaximumComponentLength = value
        End Set
    End Property

    ' ##    Wert Konstante                            Beschreibung
    ' --    ---- --------                             -----------
    ' OK     0   Unknown                              The media type cannot be determined.
    ' X      1   F5_1Pt2_512                          5 1/4-inch, 1.2-MB floppy disk, 512 bytes/sector.
    ' X      2   F3_1Pt44_512                         3 1/2-inch, 1.44-MB floppy disk, 512 bytes/sector.
    ' X      3   F3_2Pt88_512                         3 1/2-inch, 2.88-MB floppy disk, 512 bytes/sector.
    ' X      4   F3_20Pt8_512                         3 1/2-inch, 20.8-MB floppy disk, 512 bytes/sector.
    ' X      5   F3_720_512                           3 1/2-inch, 720-KB floppy disk, 512 bytes/sector.
    ' X      6   F5_360_512                           5 1/4-inch, 360-KB floppy disk, 512 bytes/sector.
    ' X      7   F5_320_512                           5 1/4-inch, 320-KB floppy disk, 512 bytes/sector.
    ' X      8   F5_320_1024                          5 1/4-inch, 320-KB floppy disk, 1024 bytes/sector.
    ' X      9   F5_180_512                           5 1/4-inch, 180-KB floppy disk, 512 bytes/sector.
    ' X      10  F5_160_512                           5 1/4-inch, 160-KB floppy disk, 512 bytes/sector.
    ' :      11  RemovableMedia                       Removable media other than floppy.
    ' X      12  FixedHarddisk                        Fixed hard disk.
    ' X      13  F3_120M_512                          3 1/2-inch, 120M floppy disk with 512 bytes/sector. This is a 3 1/2-inch, 120M floppy disk that uses 512 bytes per sector. It is used in the Sony MPC-120FD Micro Floppy system.
    ' X      14  F3_640_512                           3 1/2-inch, 640K floppy disk with 512 bytes/sector. This is a 3 1/2-inch, 640K floppy disk that uses 512 bytes per sector.
    ' X      15  F5_640_512                           5 1/4-inch, 640K floppy disk with 512 bytes/sector. This is a 5 1/4-inch, 640K floppy disk that uses 512 bytes per sector.
    ' X      16  F5_720_512                           5 1/4-inch, 720K floppy disk with 512 bytes/sector. This is a 5 1/4-inch, 720K floppy disk that uses 512 bytes per sector.
    ' X      17  F3_1Pt2_512                          3 1/2-inch, 1.2M floppy disk with 512 bytes/sector.
    ' X      18  F3_1Pt23_1024                        3 1/2-inch, 1.23M floppy disk with 1,024 bytes/sector.
    ' X      19  F5_1Pt23_1024                        5 1/4-inch, 1.23M floppy disk with 1,024 bytes/sector.
    ' X      20  F3_128Mb_512                         3.5-inch, 128 MB floppy disk with 512 bytes/sector. This is a 3 1/2-inch, 128MB floppy disk that uses 512 bytes per sector.
    ' X      21  F3_230Mb_512                         3.5-inch, 230 MB floppy disk with 512 bytes/sector. This is a 3 1/2-inch, 230MB floppy disk that uses 512 bytes per sector.
    ' X      22  F8_256_128                           8-inch, 256K floppy disk with 128 bytes/sector. This is an 8-inch, 256K floppy disk that uses 128 bytes per sector.
    Private _MediaType As UInt32
    ''' <summary>
    ''' Kept raw for the same reasons as DriveType; the table above lists the codes.
    ''' </summary>
    Public Property MediaType As UInt32
        Get
            Return _MediaType
        End Get
        Set(ByVal value As UInt32)
            _MediaType = value
        End Set
    End Property
    ''' <summary>
    ''' Excluded from XML so only MediaType is serialized.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property MediaTypeAsEnum As MediaTypeEnum
        Get
            ' Codes above 22 come back as unnamed MediaTypeEnum values.
            Return DirectCast(Me.MediaType, MediaTypeEnum)
        End Get
        Set(value As MediaTypeEnum)
            Me.MediaType = value
        End Set
    End Property
    ''' <summary>
    ''' The underlying UInt32 matches MediaType, and every member is numbered explicitly to equal
    ''' its WMI code.
    ''' </summary>
    Public Enum MediaTypeEnum As UInt32
        Unknown = 0
        F5_1Pt2_512 = 1
        F3_1Pt44_512 = 2
        F3_2Pt88_512 = 3
        F3_20Pt8_512 = 4
        F3_720_512 = 5
        F5_360_512 = 6
        F5_320_512 = 7
        F5_320_1024 = 8
        F5_180_512 = 9
        F5_160_512 = 10
        RemovableMedia = 11
        FixedHarddisk = 12
        F3_120M_512 = 13
        F3_640_512 = 14
        F5_640_512 = 15
        F5_720_512 = 16
        F3_1Pt2_512 = 17
        F3_1Pt23_1024 = 18
        F5_1Pt23_1024 = 19
        F3_128Mb_512 = 20
        F3_230Mb_512 = 21
        F8_256_128 = 22
    End Enum

    Private _ProviderName As String
    Public Property ProviderName As String
        Get
            Return _ProviderName
        End Get
        Set(ByVal value As String)
            _ProviderName = value
        End Set
    End Property

    Private _QuotasDisabled As Boolean
    Public Property QuotasDisabled As Boolean
        Get
            Return _QuotasDisabled
        End Get
        Set(ByVal value As Boolean)
            _QuotasDisabled = value
        End Set
    End Property

    Private _QuotasIncomplete As Boolean
    Public Property QuotasIncomplete As Boolean
        Get
            Return _QuotasIncomplete
        End Get
        Set(ByVal value As Boolean)
            _QuotasIncomplete = value
        End Set
    End Property

    Private _QuotasRebuilding As Boolean
    Public Property QuotasRebuilding As Boolean
        Get
            Return _QuotasRebuilding
        End Get
        Set(ByVal value As Boolean)
            _QuotasRebuilding = value
        End Set
    End Property

    Private _SupportsDiskQuotas As Boolean
    Public Property SupportsDiskQuotas As Boolean
        Get
            Return _SupportsDiskQuotas
        End Get
        Set(ByVal value As Boolean)
            _SupportsDiskQuotas = value
        End Set
    End Property

    Private _SupportsFileBasedCompression As Boolean
    Public Property SupportsFileBasedCompression As Boolean
        Get
            Return _SupportsFileBasedCompression
        End Get
        Set(ByVal value As Boolean)
            _SupportsFileBasedCompression = value
        End Set
    End Property

    Private _VolumeDirty As Boolean
    Public Property VolumeDirty As Boolean
        Get
            Return _VolumeDirty
        End Get
        Set(ByVal value As Boolean)
            _VolumeDirty = value
        End Set
    End Property

    Private _VolumeName As String
    Public Property VolumeName As String
        Get
            Return _VolumeName
        End Get
        Set(ByVal value As String)
            _VolumeName = value
        End Set
    End Property

    Private _VolumeSerialNumber As String
    Public Property VolumeSerialNumber As String
        Get
            Return _VolumeSerialNumber
        End Get
        Set(ByVal value As String)
            _VolumeSerialNumber = value
        End Set
    End Property


End Class
