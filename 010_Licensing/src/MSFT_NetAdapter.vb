Imports System.Management

''' <summary>
''' Holds one adapter's WMI values as raw numbers. Each status code also has an AsEnum view that
''' reads and writes the same backing property, so the two always agree and only the raw number is
''' written to XML.
''' </summary>
Public Class MSFT_NetAdapter
	Inherits CIM_NetworkPort

	'''<SUMMARY>
	''' A string containing the description name for the network interface. Typically, this string includes the 
	''' manufacturer and model name of the network interface. For example, “Intel 8255x-based PCI Ethernet Adapter (10/100)”.
	''' </SUMMARY>
	Public Property InterfaceDescription As String

	'''<SUMMARY>
	''' A string containing the current friendly name for the network interface. For example, “Local Area Connection” or “ISP Connection”.
	''' </SUMMARY>
	Public Property InterfaceName As String

	'''<SUMMARY>
	''' Describes a 64-bit value that contains the NET_LUID structure for this network interface.
	''' </SUMMARY>
	Public Property NetLuid As UInt64

	'''<SUMMARY>
	''' Contains the Globally Unique Identifier (GUID) for this interface. This GUID value can be used for interaction 
	''' with other Windows components and for a common identifier for the network interface. This interface GUID value can be the same as the device GUID. 
	''' </SUMMARY>
	Public Property InterfaceGuid As String

	'''<SUMMARY>
	''' Contains the index of the network interface. This value must not change after the system starts.
	''' </SUMMARY>
	Public Property InterfaceIndex As UInt32

	'''<SUMMARY>
	''' Contains the name that uniquely identifies the network interface device. For most adapters, this will be the same as the DriverDescription field.
	''' </SUMMARY>
	Public Property DeviceName As String

	'''<SUMMARY>
	''' Contains the NET_IFINDEX value that corresponds to the low 24 bits of the NetLuid field for this network interface.
	''' </SUMMARY>
	Public Property NetLuidIndex As UInt32

	'''<SUMMARY>
	''' Indicates whether this network interface is a virtual interface.
	''' </SUMMARY>
	Public Property [Virtual] As Boolean

	'''<SUMMARY>
	''' Indicates whether this network interface is a hidden interface. Windows does not reliably support hidden network interfaces.
	''' </SUMMARY>
	Public Property Hidden As Boolean

	'''<SUMMARY>
	''' Indicates whether this network interface can be removed from the system.
	''' </SUMMARY>
	Public Property NotUserRemovable As Boolean

	'''<SUMMARY>
	''' The IMFilter field is only supported on Windows 10, version 1709 (Fall Creators Update) and later versions 
	''' of Windows. Indicates whether this network interface is a filter interface.
	''' </SUMMARY>
	Public Property IMFilter As Boolean

	'''<SUMMARY>
	''' An unsigned integer that specifies the interface type for this network interface. 
	''' </SUMMARY>
	Public Property InterfaceType As UInt32

	'''<SUMMARY>
	''' Indicates whether this network interface is a hardware device.
	''' False: This network interface is a software device.
	''' True: This network interface is a hardware device.
	''' </SUMMARY>
	Public Property HardwareInterface As Boolean

	'''<SUMMARY>
	''' Indicates whether this is a Windows Driver Model (WDM) interface
	''' False: This network interface is WDM 1.0
	''' True: This network interface is a later WDM generation version.
	''' </SUMMARY>
	Public Property WdmInterface As Boolean

	'''<SUMMARY>
	''' Reserved
	''' </SUMMARY>
	Public Property EndPointInterface As Boolean

	'''<SUMMARY>
	''' Indicates whether this network interface is an iSCSI interface.
	''' False: This network interface is not an iSCSI interface.
	''' True: This network interface is an iSCSI interface.
	''' </SUMMARY>
	Public Property iSCSIInterface As Boolean

	'''<SUMMARY>
	''' Contains a set of NDIS_IF_*** flags that represent the general state of a network interface. These values are defined in Ntddndis.h in the Windows Driver Kit (WDK).
	''' 0; Unknown;A state that represents the unknown status of a network interface.
	''' 1; Present; A state that represents the present status of a network interface.
	''' 2; Started; A state that represents the started status of a network interface.
	''' 3; Disabled;A state that represents the disabled status of a network interface.
	''' </SUMMARY>
	Public Property State As UInt32
	''' <summary>
	''' Excluded from XML so State is written once. This view has no storage of its own.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property StateAsEnum As StateEnum
		Get
			' The UInt32 is converted to the enum implicitly, which compiles only with Option
			' Strict Off. A number with no member, such as 7, is kept as is and shows as the bare
			' number instead of failing.
			Return State
		End Get
		Set(value As StateEnum)
			' Setting Disabled stores 3 in State.
			State = value
		End Set
	End Property

	'''<SUMMARY>
	''' Specifies the type of media that this network interface sends and receives. This property is first defined for the physical layer (layer 1) of the OSI networking model 
	''' and then also describes the network interface for higher layers of OSI such as Link, Application. 
	'''0; IEEE802_3; This network interface represents a media type layer that is defined according IEEE 802.3 specifications.
	'''1; IEEE802_5; This network interface represents a media type layer that is defined according to IEEE 802.5 specifications.
	'''2; FDDI;  This network interface represents a fiber distributed data interface (FDDI), a type of Ethernet network.
	'''3; WAN; This network interface represents a Wide area network (WAN) medium. WAN interface drivers are used as connections for long-distance transmissions and also used for the Remote Access Services (RAS) feature.
	'''4; Local_Talk; This network interface represents a LocalTalk based network.
	'''5; DIX; This network interface represents a DIX Ethernet network.
	'''6; Raw_Arcnet; This network interface represents an Arcnet-based network.
	'''7; IEEE878_2;This network interface represents a media type layer that is defined according IEEE 802.11 specifications.
	'''8; ATM;This network interface represents an asynchronous transfer mode (ATM) based network.
	'''9; Wireless_WAN; This network interface represents a wireless WAN.
	'''10;IRDA;This network interface represents an infrared (IrDA) based network.
	'''11;BPC;This network interface represents a broadcast PC network.
	'''12;Connection_Oriented_WAN;This network interface represents a connection-oriented WAN. Connection-oriented WAN, Permanent Virtual Circuits (PVCs), and Switched Virtual Circuit (SVC) topology networks.
	'''13;IP_1394;This network interface represents an IP over IEEE380 network.
	'''14;IB;This network interface represents an Infiniband based network.
	'''15;Tunnel;This network interface represents a tunneled network.
	'''16;Native_802_11;This network interface supports native 802.11.
	'''17;Loopback;This network interface represents a Loopback network.
	'''18;WiMAX;This network interface represents a WiMAX network.
	'''19;IP;This network interface represents a generic IP network. 
	''' </SUMMARY>
	Public Property NdisMedium As UInt32
	''' <summary>
	''' Only NdisMedium is serialized. A new object reads as IEEE802_3 here, because the backing
	''' UInt32 starts at 0 and 0 is that member.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property NdisMediumAsEnum As NdisMediumEnum
		Get
			' A value above 19 still converts; it just has no name.
			Return NdisMedium
		End Get
		Set(value As NdisMediumEnum)
			NdisMedium = value
		End Set
	End Property

	'''<SUMMARY>
	''' Specifies the media type, such as cable or wireless type, on a network interface. The media-type physical layer specifies the type of wire or local wireless connection that is used.
	''' </SUMMARY>
	Public Property NdisPhysicalMedium As UInt32
	''' <summary>
	''' Excluded from XML like the other views. A new object reads as Unspecified_ because the
	''' backing value starts at 0.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property NdisPhysicalMediumAsEnum As NdisPhysicalMediumEnum
		Get
			' NdisPhysicalMediumEnum has no member for 18, so that value round-trips as the bare
			' number 18.
			Return NdisPhysicalMedium
		End Get
		Set(value As NdisPhysicalMediumEnum)
			NdisPhysicalMedium = value
		End Set
	End Property

	'''<SUMMARY>
	''' Contains the operational status for this interface. For example, Up, Down, or Testing.
	'''1; Up; The network interface can handle user traffic.
	'''2; Down; The network interface cannot handle user traffic.
	'''3; Testing; The network interface can only send and receive administrative traffic.
	'''4; Unknown ; The network interface is in an unknown state.
	'''5; Dormant ;The network interface is waiting for an external event.
	'''6; Not_Present ; The network interface is not present.
	'''7; Lower_layer_down ; The network interface is down because the lower layer interface is down.
	'''</SUMMARY>
	Public Property InterfaceOperationalStatus As UInt32
	''' <summary>
	''' Excluded from XML; InterfaceOperationalStatus is the stored copy.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property InterfaceOperationalStatusAsEnum As InterfaceOperationalStatusEnum
		Get
			' A new object holds 0, which has no member here, because the listed codes start at 1.
			Return InterfaceOperationalStatus
		End Get
		Set(value As InterfaceOperationalStatusEnum)
			InterfaceOperationalStatus = value
		End Set
	End Property

	'''<SUMMARY>
	''' Indicates whether the network interface is disconnected due to the status of the 802.1x port authentication. 
	''' Windows 8 and Windows Server 2012: This value is translated from the MIB-II component and ifOperStatus equals down(2).
	''' </SUMMARY>
	Public Property OperationalStatusDownDefaultPortNotAuthenticated As Boolean

	'''<SUMMARY>
	''' Indicates whether the media for this network interface is disconnected. 
	''' Windows 8 and Windows Server 2012: This value is translated from the MIB-II component and ifOperStatus equals down(2).
	''' </SUMMARY>
	Public Property OperationalStatusDownMediaDisconnected As Boolean

	'''<SUMMARY>
	''' Indicates whether this network interface is paused.
	''' </SUMMARY>
	Public Property OperationalStatusDownInterfacePaused As Boolean

	'''<SUMMARY>
	'''  Contains a Boolean value that designate whether the network interface is in the device low power state.
	''' False: The network interface is not in the device low power state.
	''' True: The network interface is in the device low power state.
	''' </SUMMARY>
	Public Property OperationalStatusDownLowPowerState As Boolean

	'''<SUMMARY>
	''' Contains the requested administrative status (enabled or disabled) for the network interface. This member is set by a SET requested by legacy networking applications.
	'''Value  Meaning 
	''' 1 The network interface is administratively active
	''' 2 The network interface is administratively disabled.(Set by NetAdapter).
	'''</SUMMARY>
	Public Property InterfaceAdminStatus As UInt32
	''' <summary>
	''' The enum is UInt16-based while InterfaceAdminStatus is UInt32, so the getter narrows the
	''' stored value. Only values from 0 to 65535 fit this view.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property InterfaceAdminStatusAsEnum As InterfaceAdminStatusEnum
		Get
			Return InterfaceAdminStatus
		End Get
		Set(value As InterfaceAdminStatusEnum)
			' UInt16 to UInt32 is widening, so every member is stored unchanged. For example, Down
			' stores 2.
			InterfaceAdminStatus = value
		End Set
	End Property

	'''<SUMMARY>
	''' Contains an NDIS_MEDIA_STATE value that indicates whether the media for this network interface is connected.
	''' </SUMMARY>
	Public Property MediaConnectState As UInt32
	''' <summary>
	''' Excluded from XML; MediaConnectState holds the stored number.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property MediaConnectStateAsEnum As MediaConnectStateEnum
		Get
			' A new object reads as Unknown, because the backing value starts at 0.
			Return MediaConnectState
		End Get
		Set(value As MediaConnectStateEnum)
			MediaConnectState = value
		End Set
	End Property

	'''<SUMMARY>
	''' Contains the maximum transmission unit (MTU) size of packets (in bytes) that are sent and received on this network interface. This excludes the size of the header for 
	''' the network protocol that is used to send and receive the packet. For common Ethernet interfaces, normal MTU size is 1500 bytes. When a jumbo packet feature of an 
	''' Ethernet interface is configured, the MTU size can be as large as 9014 bytes.
	''' </SUMMARY>
	Public Property MtuSize As UInt32

	'''<SUMMARY>
	''' If a VLAN is set for the network interface, contains the current VLAN ID.
	''' </SUMMARY>
	Public Property VlanID As UInt16

	'''<SUMMARY>
	''' Contains the transmit link speed, in bits per second, for the interface.
	''' </SUMMARY>
	Public Property TransmitLinkSpeed As UInt64

	'''<SUMMARY>
	''' Contains the receive link speed, in bits per second, for the interface.
	''' </SUMMARY>
	Public Property ReceiveLinkSpeed As UInt64

	'''<SUMMARY>
	''' Indicates whether the promiscuous mode is enabled for the network interface.
	'''False: The promiscuous mode for this network interface is not enabled.
	'''True: The promiscuous mode for this network interface is enabled.
	'''</SUMMARY>
	Public Property PromiscuousMode As Boolean

	'''<SUMMARY>
	''' Indicates whether a network interface is enabled to wake the computer from a low power state.
	'''False: This network interface is not enabled to wake the device from a low power state.
	'''True: This network interface is enabled to wake the device from a low power state.
	'''</SUMMARY>
	Public Property DeviceWakeUpEnable As Boolean

	'''<SUMMARY>
	''' Indicates whether the network interface is connected to a Windows Network Connection UI object on the desktop. 
	'''False: This network interface is not connected to a Network Connections UI object.
	'''True: This network interface is connected to a Network Connections UI object.
	'''</SUMMARY>
	Public Property ConnectorPresent As Boolean

	'''<SUMMARY>
	''' Specifies the media duplex state for a media speed setting. The media duplex state contains the current programmed media speed duplex setting.
	''' </SUMMARY>
	Public Property MediaDuplexState As UInt32

	'''<SUMMARY>
	''' Contains the date on which the network interface driver was written.
	'''Network Driver Interface Specification 6.30
	''' </SUMMARY>
	Public Property DriverDate As String

	'''<SUMMARY>
	''' Contains the date information for the driver that is used by this network interface.
	''' This value is set to the reverse of the DriverDate value in binary format. For example, a DriverDate value of “20150413” would be a DriverDateData of 0x20150413.
	''' </SUMMARY>
	Public Property DriverDateData As UInt64

	'''<SUMMARY>
	''' Contains the driver version number in string format.
	''' </SUMMARY>
	Public Property DriverVersionString As String

	'''<SUMMARY>
	''' The filename of the driver that is being used by this network interface.   
	''' </SUMMARY>
	Public Property DriverName As String

	'''<SUMMARY>
	''' Contains a name that represents the driver or network interface.
	''' </SUMMARY>
	Public Property DriverDescription As String

	'''<SUMMARY>
	''' The major driver version.
	''' </SUMMARY>
	Public Property MajorDriverVersion As UInt16

	'''<SUMMARY>
	''' The minor driver version.
	''' </SUMMARY>
	Public Property MinorDriverVersion As UInt16

	'''<SUMMARY>
	''' The major NDIS version.
	''' </SUMMARY>
	Public Property DriverMajorNdisVersion As Byte

	'''<SUMMARY>
	''' The minor NDIS version.
	''' </SUMMARY>
	Public Property DriverMinorNdisVersion As Byte

	'''<SUMMARY>
	''' This driver provider. The retrieval of the data for this member is not available.
	''' Note Windows requires the data in this string to be a multi byte string compatible "UTF8".
	''' </SUMMARY>
	Public Property DriverProvider As String

	'''<SUMMARY>
	''' Contains the Plug and Play identifier for this network interface. This value uniquely identifies the device (for example, PCI\VEN_10B7&amp;DEV_6055&amp;SUBSYS_006010B7&amp;REV_01).
	''' </SUMMARY>
	Public Property ComponentID As String

	'''<SUMMARY>
	''' Contains a set of interface index values for network interfaces that are under, or protected by, this network interface.
	''' </SUMMARY>
	Public Property LowerLayerInterfaceIndices As UInt32()

	'''<SUMMARY>
	''' Contains a set of interface index values for network interfaces that are over, or protected by, this network interface.
	''' </SUMMARY>
	Public Property HigherLayerInterfaceIndices As UInt32()

	'''<SUMMARY>
	''' Indicates whether this network interface is disabled by an administrator. If AdminLocked is TRUE, the StartNetAdapter command cannot be used to enable the network adapter.
	''' </SUMMARY>
	Public Property AdminLocked As Boolean


#Region "SubClasses"
	''' <summary>
	''' Members are converted to and from the raw InterfaceAdminStatus number, so renumbering a
	''' member changes how stored values read.
	''' </summary>
	Public Enum InterfaceAdminStatusEnum As UInt16
		Up = 1
		Down = 2
		Testing = 3
	End Enum


	''' <summary>
	''' Numbers follow the operational status list in the InterfaceOperationalStatus summary, 1 to
	''' 7.
	''' </summary>
	Public Enum InterfaceOperationalStatusEnum As UInt32
		Up = 1
		Down = 2
		Testing = 3
		Unknown = 4
		Dormant = 5
		Not_Present = 6
		Lower_layer_down = 7
	End Enum

	''' <summary>
	''' 0 doubles as the value of an object that was never filled.
	''' </summary>
	Public Enum MediaConnectStateEnum As UInt32
		Unknown = 0
		Connected = 1
		Disconnected = 2
	End Enum

	''' <summary>
	''' Numbers must match the NdisMedium list in the summary above, because the view converts the
	''' raw number directly. Names alone carry no meaning when saved.
	''' </summary>
	Public Enum NdisMediumEnum As UInt32
		IEEE802_3 = 0
		IEEE802_5 = 1
		FDDI = 2
		WAN = 3
		Local_Talk = 4
		DIX = 5
		Raw_Arcnet = 6
		IEEE878_2 = 7
		ATM = 8
		Wireless_WAN = 9
		IRDA = 10
		BPC = 11
		Connection_Oriented_WAN = 12
		IP_1394 = 13
		IB = 14
		Tunnel = 15
		Native_802_11 = 16
		Loopback = 17
		WiMAX = 18
		IP = 19
	End Enum

	''' <summary>
	''' Numbering has a gap at 18, and Other is 19. Keep these numbers, because stored values are
	''' converted by number.
	''' </summary>
	Public Enum NdisPhysicalMediumEnum As UInt32
		Unspecified_ = 0
		Wireless_LAN = 1
		Cable_Modem = 2
		Phone_Line = 3
		Power_Line = 4
		DSL = 5
		FC = 6
		Firewire1394 = 7
		Wireless_WAN = 8
		Native_802_11 = 9
		BlueTooth = 10
		Infiniband = 11
		WiMAX = 12
		UWB = 13
		IEEE802_3 = 14
		IEEE802_5 = 15
		IRDA = 16
		Wired_WAN = 17
		Other = 19
	End Enum


	''' <summary>
	''' Numbers match the State list in its summary, 0 to 3.
	''' </summary>
	Public Enum StateEnum As UInt32
		Unknown = 0
		Present = 1
		Started = 2
		Disabled = 3
	End Enum


#End Region

End Class
