' Holds one installed product's WMI properties in typed fields. They are filled from a
' ManagementObject through Win32_ManagementObjectHelper, or set directly after the parameterless
' constructor. WMI.GetAllManagementObjects_Win32_Product builds its results with the
' ManagementObject constructor. AssignmentType and InstallState are stored as raw numbers and
' exposed again as enums by the XmlIgnore wrapper properties at the end, which share those fields
' instead of keeping their own.
Option Explicit On
Option Strict On
<CLSCompliant(False)> Public Class Win32_Product
    Inherits CIM_Product


    ''' <summary>
    ''' Leaves every property at its default (0, Nothing or DateTime.MinValue), which keeps the type
    ''' creatable without a management object.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Passes this instance, the source object and the Win32_Product class selector to the shared
    ''' helper; properties it does not assign keep their defaults.
    ''' </summary>
    Public Sub New(ByVal ManagementObject As System.Management.ManagementObject)
        MyBase.New()
        Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_Product)
    End Sub
#Region " Properties "
    ''' <summary>
    ''' Raw assignment code; AssignmentTypeAsEnum names only 0 and 1.
    ''' </summary>
    Private _AssignmentType As UInt16
    Public Property AssignmentType() As UInt16
        Get
            Return _AssignmentType
        End Get
        Set(ByVal Value As UInt16)
            _AssignmentType = Value
        End Set
    End Property

    Private _HelpLink As String
    Public Property HelpLink() As String
        Get
            Return _HelpLink
        End Get
        Set(ByVal Value As String)
            _HelpLink = Value
        End Set
    End Property

    Private _HelpTelephone As String
    Public Property HelpTelephone() As String
        Get
            Return _HelpTelephone
        End Get
        Set(ByVal Value As String)
            _HelpTelephone = Value
        End Set
    End Property

    Private _InstallDate As String
    ''' <summary>
    ''' Marked Obsolete, so any use produces a compiler warning; InstallDate2 holds the install date
    ''' as a DateTime.
    ''' </summary>
    <System.Obsolete()> Public Property InstallDate() As String
        Get
            Return _InstallDate
        End Get
        Set(ByVal Value As String)
            _InstallDate = Value
        End Set
    End Property

    ''' <summary>
    ''' A value type, so when unset it reads as DateTime.MinValue rather than Nothing; check for
    ''' that before treating it as a real date.
    ''' </summary>
    Private _InstallDate2 As System.DateTime
    Public Property InstallDate2() As System.DateTime
        Get
            Return _InstallDate2
        End Get
        Set(ByVal Value As System.DateTime)
            _InstallDate2 = Value
        End Set
    End Property

    Private _InstallLocation As String
    Public Property InstallLocation() As String
        Get
            Return _InstallLocation
        End Get
        Set(ByVal Value As String)
            _InstallLocation = Value
        End Set
    End Property

    Private _InstallSource As String
    Public Property InstallSource() As String
        Get
            Return _InstallSource
        End Get
        Set(ByVal Value As String)
            _InstallSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Signed Int16, which lets it hold the negative codes -6, -2 and -1 listed in
    ''' InstallStateEnum.
    ''' </summary>
    Private _InstallState As Int16
    Public Property InstallState() As Int16
        Get
            Return _InstallState
        End Get
        Set(ByVal Value As Int16)
            _InstallState = Value
        End Set
    End Property

    Private _Language As String
    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal Value As String)
            _Language = Value
        End Set
    End Property

    Private _LocalPackage As String
    Public Property LocalPackage() As String
        Get
            Return _LocalPackage
        End Get
        Set(ByVal Value As String)
            _LocalPackage = Value
        End Set
    End Property

    Private _PackageCache As String
    Public Property PackageCache() As String
        Get
            Return _PackageCache
        End Get
        Set(ByVal Value As String)
            _PackageCache = Value
        End Set
    End Property

    Private _PackageCode As String
    Public Property PackageCode() As String
        Get
            Return _PackageCode
        End Get
        Set(ByVal Value As String)
            _PackageCode = Value
        End Set
    End Property

    Private _PackageName As String
    Public Property PackageName() As String
        Get
            Return _PackageName
        End Get
        Set(ByVal Value As String)
            _PackageName = Value
        End Set
    End Property

    Private _ProductID As String
    Public Property ProductID() As String
        Get
            Return _ProductID
        End Get
        Set(ByVal Value As String)
            _ProductID = Value
        End Set
    End Property

    Private _RegCompany As String
    Public Property RegCompany() As String
        Get
            Return _RegCompany
        End Get
        Set(ByVal Value As String)
            _RegCompany = Value
        End Set
    End Property

    Private _RegOwner As String
    Public Property RegOwner() As String
        Get
            Return _RegOwner
        End Get
        Set(ByVal Value As String)
            _RegOwner = Value
        End Set
    End Property

    Private _Transforms As String
    Public Property Transforms() As String
        Get
            Return _Transforms
        End Get
        Set(ByVal Value As String)
            _Transforms = Value
        End Set
    End Property

    Private _URLInfoAbout As String
    Public Property URLInfoAbout() As String
        Get
            Return _URLInfoAbout
        End Get
        Set(ByVal Value As String)
            _URLInfoAbout = Value
        End Set
    End Property

    Private _URLUpdateInfo As String
    Public Property URLUpdateInfo() As String
        Get
            Return _URLUpdateInfo
        End Get
        Set(ByVal Value As String)
            _URLUpdateInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, not a number, so no numeric conversion happens on it here.
    ''' </summary>
    Private _WordCount As String
    Public Property WordCount() As String
        Get
            Return _WordCount
        End Get
        Set(ByVal Value As String)
            _WordCount = Value
        End Set
    End Property
#End Region
#Region " Enumerations "
    ''' <summary>
    ''' Only 0 and 1 are named; other stored values cast to an unnamed enum value without error.
    ''' </summary>
    Public Enum AssignmentTypeEnum As UInt16
        ProductAssignedByUser = 0
        ProductAssignedByComputer = 1
    End Enum

    ''' <summary>
    ''' Codes such as 0, 3, 4 and -3 to -5 have no member; InstallStateAsEnum returns them as bare
    ''' numbers, e.g. 5 reads as Installed but 3 reads as 3.
    ''' </summary>
    Public Enum InstallStateEnum As Int16
        Bad_Configuration = -6
        Invalid_Argument = -2
        Unknown_Package = -1
        Advertised = 1
        Absent = 2
        Installed = 5
    End Enum
#End Region
#Region " Enumeration-Wrappers "
    ''' <summary>
    ''' Getter casts the raw field and setter writes back through AssignmentType, so the two views
    ''' never diverge; XmlIgnore keeps this view out of XML output.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property AssignmentTypeAsEnum() As AssignmentTypeEnum
        Get
            Return CType(AssignmentType, AssignmentTypeEnum)
        End Get
        Set(ByVal Value As AssignmentTypeEnum)
            AssignmentType = CType(Value, UInt16)
        End Set
    End Property

    ''' <summary>
    ''' Setting InstallStateAsEnum = InstallStateEnum.Absent stores 2 in InstallState, which is the
    ''' only value XML serialization records.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property InstallStateAsEnum() As InstallStateEnum
        Get
            Return CType(InstallState, InstallStateEnum)
        End Get
        Set(ByVal Value As InstallStateEnum)
            InstallState = CType(Value, Int16)
        End Set
    End Property
#End Region
End Class
