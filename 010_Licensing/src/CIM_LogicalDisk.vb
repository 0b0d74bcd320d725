''' <summary>
''' Base of Win32_LogicalDisk; Size is in bytes.
''' </summary>
<CLSCompliant(False)> Public Class CIM_LogicalDisk
    Inherits CIM_LogicalDevice

    Public Property Size As UInt64
End Class
