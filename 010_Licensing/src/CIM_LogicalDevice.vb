''' <summary>
''' Base of the WMI device classes; DeviceID names the device, for a disk its drive.
''' </summary>
<CLSCompliant(False)> Public Class CIM_LogicalDevice
    Inherits CIM_LogicalElement

    Public Property DeviceID As String
End Class
