''' <summary>
''' Extends CIM_LogicalPort with network data: port number, link technology, addresses, duplex and
''' auto-sense flags, and supported and active transmission unit sizes. Speed, MaxSpeed and PortType
''' come from the base class. PermanentAddress, NetworkAddresses and AutoSense are declared again
''' here, separately from CIM_NetworkAdapter, which is not a base of this class. Every property
''' simply stores its value. LinkTechnologyAsEnum is a typed view over LinkTechnology.
''' </summary>
<CLSCompliant(False)> Public Class CIM_NetworkPort

    Inherits CIM_LogicalPort


    ''' <summary>
    ''' Values run from 0 to 11 with no gaps. A higher stored LinkTechnology still reads back
    ''' through LinkTechnologyAsEnum, just without a name.
    ''' </summary>
    Public Enum LinkTechnologyEnum As UShort
        Unknown = 0
        Other = 1
        Ethernet = 2
        IB = 3
        FC = 4
        FDDI = 5
        ATM = 6
        Token_Ring = 7
        Frame_Relay = 8
        Infrared = 9
        BlueTooth = 10
        Wireless_LAN = 11
    End Enum

    Private _OtherNetworkPortType As String
    Private _PortNumber As UShort
    Private _LinkTechnology As UShort
    Private _OtherLinkTechnology As String
    Private _PermanentAddress As String
    Private _NetworkAddresses As String()
    Private _FullDuplex As Boolean
    Private _AutoSense As Boolean
    Private _SupportedMaximumTransmissionUnit As ULong
    Private _ActiveMaximumTransmissionUnit As ULong


    ''' <summary>
    ''' Free text alongside the base class's numeric PortType. Nothing here ties the two together or
    ''' clears this text when PortType changes.
    ''' </summary>
    Public Property OtherNetworkPortType As String
        Set(value As String)
            _OtherNetworkPortType = value
        End Set
        Get
            Return _OtherNetworkPortType
        End Get
    End Property

    Public Property PortNumber As UShort
        Set(value As UShort)
            _PortNumber = value
        End Set
        Get
            Return _PortNumber
        End Get
    End Property

    Public Property LinkTechnology As UShort
        Set(value As UShort)
            _LinkTechnology = value
        End Set
        Get
            Return _LinkTechnology
        End Get
    End Property
    ''' <summary>
    ''' Only LinkTechnology is written to XML. Setting Ethernet here stores 2, and a stored 2 reads
    ''' back as Ethernet.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LinkTechnologyAsEnum As LinkTechnologyEnum
        Set(value As LinkTechnologyEnum)
            Me.LinkTechnology = value
        End Set
        Get
            Return Me.LinkTechnology
        End Get
    End Property

    ''' <summary>
    ''' Not checked against LinkTechnology, so it may hold text even when LinkTechnology is not
    ''' Other (1).
    ''' </summary>
    Public Property OtherLinkTechnology As String
        Set(value As String)
            _OtherLinkTechnology = value
        End Set
        Get
            Return _OtherLinkTechnology
        End Get
    End Property

    Public Property PermanentAddress As String
        Set(value As String)
            _PermanentAddress = value
        End Set
        Get
            Return _PermanentAddress
        End Get
    End Property

    Public Property NetworkAddresses As String()
        Set(value As String())
            ' Stores the array reference as given, not a copy.
            _NetworkAddresses = value
        End Set
        Get
            Return _NetworkAddresses
        End Get
    End Property

    Public Property FullDuplex As Boolean
        Set(value As Boolean)
            _FullDuplex = value
        End Set
        Get
            Return _FullDuplex
        End Get
    End Property

    Public Property AutoSense As Boolean
        Set(value As Boolean)
            _AutoSense = value
        End Set
        Get
            Return _AutoSense
        End Get
    End Property

    ''' <summary>
    ''' The two sizes are independent. ActiveMaximumTransmissionUnit is not limited to
    ''' SupportedMaximumTransmissionUnit.
    ''' </summary>
    Public Property SupportedMaximumTransmissionUnit As ULong
        Set(value As ULong)
            _SupportedMaximumTransmissionUnit = value
        End Set
        Get
            Return _SupportedMaximumTransmissionUnit
        End Get
    End Property

    Public Property ActiveMaximumTransmissionUnit As ULong
        Set(value As ULong)
            _ActiveMaximumTransmissionUnit = value
        End Set
        Get
            Return _ActiveMaximumTransmissionUnit
        End Get
    End Property


End Class
