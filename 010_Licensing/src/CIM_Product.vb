''' <summary>
''' Base of Win32_Product: an installed product with its name, version, vendor and description.
''' </summary>
<CLSCompliant(False)> Public Class CIM_Product
    Public Property Name As String
    Public Property Version As String
    Public Property Vendor As String
    Public Property Description As String
End Class
