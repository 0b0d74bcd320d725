''' <summary>
''' Stores a network adapter's auto-sense flag, speeds and addresses on top of CIM_LogicalDevice.
''' The values are kept as set, with no checks such as Speed against MaxSpeed.
''' </summary>
<CLSCompliant(False)> Public Class CIM_NetworkAdapter

    Inherits CIM_LogicalDevice


    Private _AutoSense As Boolean
    Private _MaxSpeed As ULong
    Private _NetworkAddresses As String()
    Private _PermanentAddress As String
    Private _Speed As ULong


    Public Property AutoSense As Boolean
        Set(value As Boolean)
            _AutoSense = value
        End Set
        Get
            Return _AutoSense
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

    Public Property NetworkAddresses As String()
        Set(value As String())
            ' Keeps the caller's array reference, so later changes to that array show through this
            ' property. Nothing is stored as given.
            _NetworkAddresses = value
        End Set
        Get
            Return _NetworkAddresses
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

    Public Property Speed As ULong
        Set(value As ULong)
            _Speed = value
        End Set
        Get
            Return _Speed
        End Get
    End Property

End Class
