''' <summary>
''' Stores a port's speeds, usage restriction and port type on top of CIM_LogicalDevice, with no
''' validation and no checks between properties. The numeric codes are kept as UShort, so they
''' serialize as numbers. UsageRestrictionAsEnum is a typed view over that same stored value, not a
''' second copy. The PortType range fields describe how PortType values are grouped, but nothing in
''' the class reads them.
''' </summary>
<CLSCompliant(False)> Public Class CIM_LogicalPort

    Inherits CIM_LogicalDevice

    ' Values of the UsageRestriction property.
    Public Enum UsageRestrictionEnum As UShort
        ''' <summary>
        ''' Value 1 has no name. A stored 1 still reads back through UsageRestrictionAsEnum, as an
        ''' unnamed enum value, instead of failing.
        ''' </summary>
        Unknown = 0
        Front_end_only = 2
        Back_end_only = 3
        Not_restricted = 4
    End Enum

    ' Values of the PortType property.
    Public PortTypeUnknown As UShort = 0
    Public PortTypeOther As UShort = 1
    Public PortTypeNotApplicable As UShort = 2
    ''' <summary>
    ''' These are instance fields, not constants, so reading them needs an object. Together with 0,
    ''' 1 and 2, the bands 3 to 15999 and 16000 to 65535 cover every possible UShort value, since
    ''' 65535 is the UShort maximum.
    ''' </summary>
    Public PortTypeDMTFReservedStart As UShort = 3
    Public PortTypeDMTFReservedEnd As UShort = 15999
    Public PortTypeVendorReservedStart As UShort = 16000
    Public PortTypeVendorReserved As UShort = 65535

    Private _Speed As ULong
    Private _MaxSpeed As ULong
    Private _RequestedSpeed As ULong
    Private _UsageRestriction As UShort
    Private _PortType As UShort
    Private _OtherPortType As String


    Public Property Speed As ULong
        Set(value As ULong)
            _Speed = value
        End Set
        Get
            Return _Speed
        End Get
    End Property

    Public Property MaxSpeed As ULong
        Set(value As ULong)
            _MaxSpeed = value
        End Set
        Get
            Return _MaxSpeed
        End Get
    End Property

    Public Property RequestedSpeed As ULong
        Set(value As ULong)
            _RequestedSpeed = value
        End Set
        Get
            Return _RequestedSpeed
        End Get
    End Property

    Public Property UsageRestriction As UShort
        Set(value As UShort)
            _UsageRestriction = value
        End Set
        Get
            Return _UsageRestriction
        End Get
    End Property
    ''' <summary>
    ''' Kept out of XML, so only the numeric UsageRestriction is written. Both directions go through
    ''' UsageRestriction, so setting Back_end_only stores 3.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property UsageRestrictionAsEnum As UsageRestrictionEnum
        Set(value As UsageRestrictionEnum)
            Me.UsageRestriction = value
        End Set
        Get
            Return Me.UsageRestriction
        End Get
    End Property

    Public Property PortType As UShort
        Set(value As UShort)
            _PortType = value
        End Set
        Get
            Return _PortType
        End Get
    End Property

    Public Property OtherPortType As String
        Set(value As String)
            _OtherPortType = value
        End Set
        Get
            Return _OtherPortType
        End Get
    End Property

End Class
