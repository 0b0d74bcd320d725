''' <summary>
''' Base of the WMI classes for logical things (devices, operating systems, BIOS).
''' </summary>
<CLSCompliant(False)> Public Class CIM_LogicalElement
    Inherits CIM_ManagedSystemElement
End Class
