''' <summary>
''' Base of Win32_BIOS.
''' </summary>
<CLSCompliant(False)> Public Class CIM_BIOSElement
    Inherits CIM_LogicalElement
End Class
