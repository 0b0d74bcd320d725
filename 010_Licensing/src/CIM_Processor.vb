''' <summary>
''' Base of Win32_Processor.
''' </summary>
<CLSCompliant(False)> Public Class CIM_Processor
    Inherits CIM_LogicalDevice
End Class
