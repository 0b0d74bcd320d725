' Win32_MotherboardDevice; CIM Version 2.7.0 / Win32 Version 10.0.18362.0

Imports System.Management

''' <summary>
''' Wrapper for the WMI motherboard class; it adds three string properties to those of
''' CIM_LogicalDevice.
''' </summary>
<CLSCompliant(False)>
Public Class Win32_MotherboardDevice
    Inherits CIM_LogicalDevice

    ' constructors ----------------------------------------------
    Public Sub New()
    End Sub
    Public Sub New(ManagementObject As ManagementObject)
        ' Fills all properties by WMI name through the helper and, unlike Win32_LogicalDisk, keeps
        ' no ManagementObject, so no WMI methods can be invoked on it later.
        Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_MatherboardDevice)
    End Sub


    ' keys -----------------------------------------------------------------------
    ' inherited


    ' methods --------------------------------------------------------------------
    ' keine


    ' type specific properties -----------------------------------------------------

    Private _PrimaryBusType As String
    ''' <summary>
    ''' Set by name through CallByName, so renaming this property stops it from being filled and
    ''' makes population fail at this property.
    ''' </summary>
    Public Property PrimaryBusType As String
        Get
            Return _PrimaryBusType
        End Get
        Set(ByVal value As String)
            _PrimaryBusType = value
        End Set
    End Property

    Private _RevisionNumber As String
    Public Property RevisionNumber As String
        Get
            Return _RevisionNumber
        End Get
        Set(ByVal value As String)
            _RevisionNumber = value
        End Set
    End Property

    Private _SecondaryBusType As String
    Public Property SecondaryBusType As String
        Get
            Return _SecondaryBusType
        End Get
        Set(ByVal value As String)
            _SecondaryBusType = value
        End Set
    End Property


End Class
