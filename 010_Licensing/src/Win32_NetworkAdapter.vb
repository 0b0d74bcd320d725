' Win32_NetworkAdapter; CIM Version 2.7.0 / Win32 Version 10.0.18362.0

Imports System.Management

Public Class Win32_NetworkAdapter
    Inherits CIM_NetworkAdapter

    ' constructors ----------------------------------------------
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies properties the same way as the other classes. The ManagementObject is not kept, since
    ''' no WMI methods are called here.
    ''' </summary>
    Public Sub New(ManagementObject As ManagementObject)
        Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_NetworkAdapter)
    End Sub


    ' keys -----------------------------------------------------------------------
    ' inherited


    ' methods --------------------------------------------------------------------
    ' keine


    ' type specific properties -----------------------------------------------------

    Private _AdapterType As String
    ''' <summary>
    ''' AdapterType and AdapterTypeID are copied separately from WMI, and nothing keeps them
    ''' consistent if one is changed later.
    ''' </summary>
    Public Property AdapterType As String
        Get
            Return _AdapterType
        End Get
        Set(ByVal value As String)
            _AdapterType = value
        End Set
    End Property

    ' _AdapterTypeEnum
    ' ANG     AdapterTypeID    AdapterType
    ' X        0               Ethernet 802.3
    ' X        1               Token Ring 802.5
    ' X        2               Fiber Distributed Data Interface (FDDI)
    ' X        3               Wide Area Network (WAN)
    ' X        4               LocalTalk
    ' X        5               Ethernet using DIX header format
    ' X        6               ARCNET
    ' X        7               ARCNET (878.2)
    ' X        8               ATM
    ' X        9               Wireless
    ' X        10              Infrared Wireless
    ' X        11              Bpc
    ' X        12              CoWan
    ' X        13              Firewire1394
    Private _AdapterTypeID As UInt16
    ''' <summary>
    ''' UInt16 matches the CIM uint16, so the boxed value assigns directly. It is also the form
    ''' written by XML serialization.
    ''' </summary>
    Public Property AdapterTypeID As UInt16
        Get
            Return _AdapterTypeID
        End Get
        Set(ByVal value As UInt16)
            _AdapterTypeID = value
        End Set
    End Property
    ''' <summary>
    ''' Kept out of XML so the adapter type is serialized only once, through AdapterTypeID.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property AdapterTypeAsEnum As AdapterTypeEnum
        Get
            ' No range check is done, so an ID above 13 yields an unnamed AdapterTypeEnum value.
            Return DirectCast(Me.AdapterTypeID, AdapterTypeEnum)
        End Get
        Set(value As AdapterTypeEnum)
            ' The enum and the property share UInt16, so this assignment cannot overflow.
            Me.AdapterTypeID = value
        End Set
    End Property
    ''' <summary>
    ''' Member names turn the spaces and punctuation of the table's descriptions into underscores.
    ''' Values must stay equal to the WMI codes.
    ''' </summary>
    Public Enum AdapterTypeEnum As UInt16
        Ethernet_802_3 = 0
        Token_Ring_802_5 = 1
        Fiber_Distributed_Data_Interface_FDDI = 2
        Wide_Area_Network_WAN = 3
        LocalTalk = 4
        Ethernet_using_DIX_header_format = 5
        ARCNET = 6
        ARCNET_878_2 = 7
        ATM = 8
        Wireless = 9
        Infrared_Wireless = 10
        Bpc = 11
        CoWan = 12
        Firewire1394 = 13
    End Enum


    Private _GUID As String
    Public Property GUID As String
        Get
            Return Me._GUID
        End Get
        Set(ByVal value As String)
            Me._GUID = value
        End Set
    End Property


    Private _Index As UInt32
    Public Property Index As UInt32
        Get
            Return _Index
        End Get
        Set(ByVal value As UInt32)
            _Index = value
        End Set
    End Property


    Private _Installed As Boolean
    Public Property Installed As Boolean
        Get
            Return _Installed
        End Get
        Set(ByVal value As Boolean)
            _Installed = value
        End Set
    End Property


    Private _InterfaceIndex As UInt32
    Public Property InterfaceIndex As UInt32
        Get
            Return _InterfaceIndex
        End Get
        Set(ByVal value As UInt32)
            _InterfaceIndex = value
        End Set
    End Property

    Private _MACAddress As String
    Public Property MACAddress As String
        Get
            Return _MACAddress
        End Get
        Set(ByVal value As String)
            _MACAddress = value
        End Set
    End Property


    Private _Manufacturer As String
    Public Property Manufacturer As String
        Get
            Return _Manufacturer
        End Get
        Set(ByVal value As String)
            _Manufacturer = value
        End Set
    End Property


    Private _MaxNumberControlled As UInt32
    Public Property MaxNumberControlled As UInt32
        Get
            Return _MaxNumberControlled
        End Get
        Set(ByVal value As UInt32)
            _MaxNumberControlled = value
        End Set
    End Property


    Private _NetConnectionID As String
    Public Property NetConnectionID As String
        Get
            Return _NetConnectionID
        End Get
        Set(ByVal value As String)
            _NetConnectionID = value
        End Set
    End Property

    ' ##    Wert Konstante              Beschreibung
    ' --    ---- --------               -----------
    ' OK     0   Disconnected           Disconnected. An adapter in this state is not connected to the network, possibly because the cable is unplugged.
    ' [X]    1   Connecting             Connecting. The adapter is connecting to the network. Windows 2000 is attempting to make a connection but has not yet established one.
    ' [X]    2   Connected              Connected. The adapter is connected to the network. It has active signaling and an IP address.
    ' [X]    3   Disconnecting          Disconnecting. The adapter is disconnecting from the network and will soon be in the Disconnected state.
    ' ##     4   Hardware_not_present   Hardware not present. The hardware for this adapter is not present on the system.
    ' ##     5   Hardware_disabled      Hardware disabled. The hardware for this adapter has been disabled on the system.
    ' ##     6   Hardware_malfunction   Hardware malfunction. Indicates that there is a problem with the hardware for this device.
    ' [X]     7   Media_disconnected    Media disconnected. The hardware for this adapter is working properly but is unable to connect to the network. For example, an RJ45 cable may not be plugged in.
    ' ##     8   Authenticating         Authenticating. The adapter is connecting to the network, performing the required security handshake.
    ' ##     9   Authentication_succeeded   Authentication succeeded. The network security handshake was successful.
    ' ##    10   Authentication_failed   Authentication failed. Either the network security handshake failed or Windows 2000 was unable to establish initial connectivity.
    ' [X]    11   Invalid_address        Invalid address. The network address is not valid.
    ' ##    12   Credentials_required   Credentials required. Windows requires credentials (for example, a user name and password) to gain network access.
    Private _NetConnectionStatus As UInt16
    ''' <summary>
    ''' Holds the raw status as WMI reports it; NetConnectionStatusAsEnum reads and writes through
    ''' this property.
    ''' </summary>
    Public Property NetConnectionStatus As UInt16
        Get
            Return _NetConnectionStatus
        End Get
        Set(ByVal value As UInt16)
            _NetConnectionStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Excluded from XML so only the numeric status is serialized.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property NetConnectionStatusAsEnum As NetConnectionStatusEnum
        Get
            ' Codes above 12 come back as unnamed enum values.
            Return DirectCast(Me.NetConnectionStatus, NetConnectionStatusEnum)
        End Get
        Set(value As NetConnectionStatusEnum)
            Me.NetConnectionStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Each member is numbered explicitly, so reordering members does not change the mapping to the
    ''' status codes above.
    ''' </summary>
    Public Enum NetConnectionStatusEnum As UInt16
        Disconnected = 0
        Connecting = 1
        Connected = 2
        Disconnecting = 3
        Hardware_not_present = 4
        Hardware_disabled = 5
        Hardware_malfunction = 6
        Media_disconnected = 7
        Authenticating = 8
        Authentication_succeeded = 9
        Authentication_failed = 10
        Invalid_address = 11
        Credentials_required = 12
    End Enum


    Private _NetEnabled As Boolean
    Public Property NetEnabled As Boolean
        Get
            Return _NetEnabled
        End Get
        Set(ByVal value As Boolean)
            _NetEnabled = value
        End Set
    End Property


    Private _PhysicalAdapter As Boolean
    Public Property PhysicalAdapter As Boolean
        Get
            Return _PhysicalAdapter
        End Get
        Set(ByVal value As Boolean)
            _PhysicalAdapter = value
        End Set
    End Property


    Private _ProductName As String
    Public Property ProductName As String
        Get
            Return _ProductName
        End Get
        Set(ByVal value As String)
            _ProductName = value
        End Set
    End Property


    Private _ServiceName As String
    Public Property ServiceName As String
        Get
            Return _ServiceName
        End Get
        Set(ByVal value As String)
            _ServiceName = value
        End Set
    End Property


    ''' <summary>
    ''' This is the only Date property here. It receives a DateTime only because CreateWin32Instance
    ''' converts the DMTF string when the target is a Date.
    ''' </summary>
    Private _TimeOfLastReset As Date
    Public Property TimeOfLastReset As Date
        Get
            Return _TimeOfLastReset
        End Get
        Set(ByVal value As Date)
            _TimeOfLastReset = value
        End Set
    End Property


End Class
