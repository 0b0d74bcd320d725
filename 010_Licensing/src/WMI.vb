' Runs WQL queries through ManagementObjectSearcher and turns each returned management object into
' a wrapper class instance. The generic method builds the query from the wrapper type's own name
' and creates results by reflection. The specific methods take the class name from
' Win32_ManagementObjectHelper and construct the wrapper directly. Only the generic method catches
' errors; the others let exceptions reach the caller.
Option Explicit On
Option Strict On
''' <summary>
'''     This class provides easy access to managementobjects and methods
'''     Please refer to microsoft library for more information on specific WMI objects.
''' </summary>
<CLSCompliant(False)> Public Class WMI

#Region " Get all Management Object instances "

    ''' <summary>
    ''' Same as the overload below with no filter, so the query selects every instance.
    ''' </summary>
    Public Shared Function GetAllManagementObjects(Of T)() As List(Of T)
        Return GetAllManagementObjects(Of T)(String.Empty)
    End Function

    Public Shared Function GetAllManagementObjects(Of T)(ByVal WhereClause As String) As List(Of T)
        Dim objects As List(Of T) = New List(Of T)

        ' Accepts the filter with or without its leading keyword: "DeviceID='C:'" becomes " where
        ' DeviceID='C:'", while "  WHERE DeviceID='C:'" passes unchanged because the check trims
        ' and lowercases first.
        If (Not String.IsNullOrEmpty(WhereClause)) AndAlso (Not WhereClause.Trim.ToLower.StartsWith("where ")) Then
            WhereClause = " where " & WhereClause
        End If
        Try
            ' The WMI class queried is GetType(T).Name, so T's name must equal the WMI class name.
            Using MOS As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(String.Format("select * from {0} {1}", GetType(T).Name, WhereClause))
                MOS.Get()
                For Each MO As System.Management.ManagementBaseObject In MOS.Get()
                    ' Activator picks T's constructor from the runtime type of MO, so T needs a
                    ' public constructor accepting that object, or creation fails and lands in the
                    ' Catch.
                    objects.Add(CType(System.Activator.CreateInstance(GetType(T), MO), T))
                Next
            End Using
        Catch ex As Exception
            ' Any failure is shown in a message box and swallowed; the list then holds only the
            ' objects added before the error.
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return objects
    End Function

    Public Shared Function GetAllManagementObjects_Win32_LogicalDisk() As Dictionary(Of String, Win32_LogicalDisk)
        Dim disks As Dictionary(Of String, Win32_LogicalDisk) = New Dictionary(Of String, Win32_LogicalDisk)


        Dim ClassName As String = Win32_ManagementObjectHelper.GetWin32ClassName(Win32_ManagementObjectHelper.Win32ClassEnum.Win32_LogicalDisk)
        Using MOS As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(String.Format("select * from {0}", ClassName))
            For Each MO As System.Management.ManagementObject In MOS.Get()
                Dim disk As Win32_LogicalDisk = New Win32_LogicalDisk(MO)
                ' Keyed by DeviceID; Dictionary.Add throws on a repeated ID.
                disks.Add(disk.DeviceID, disk)
            Next
        End Using
        Return disks
    End Function

    <Obsolete()> Public Shared Function GetAllManagementObjects_Win32_Product() As List(Of Win32_Product)
        Dim products As List(Of Win32_Product) = New List(Of Win32_Product)


        Dim ClassName As String = Win32_ManagementObjectHelper.GetWin32ClassName(Win32_ManagementObjectHelper.Win32ClassEnum.Win32_Product)
        Using MOS As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(String.Format("select * from {0}", ClassName))
            For Each MO As System.Management.ManagementObject In MOS.Get()
                Dim product As Win32_Product = New Win32_Product(MO)
                products.Add(product)
            Next
        End Using
        Return products
    End Function

    <Obsolete()> Public Shared Function GetAllManagementObjects_Win32_Product(ByVal Vendor As String) As List(Of Win32_Product)
        Dim products As List(Of Win32_Product) = New List(Of Win32_Product)


        Dim ClassName As String = Win32_ManagementObjectHelper.GetWin32ClassName(Win32_ManagementObjectHelper.Win32ClassEnum.Win32_Product)
        ' Backslashes are escaped before quotes so the backslash added in front of each quote is
        ' not doubled again; O'Brien becomes O\'Brien, and Nothing becomes an empty pattern, '%%'.
        Dim SafeVendor As String = If(Vendor, String.Empty).Replace("\", "\\").Replace("'", "\'")
        Using MOS As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher(String.Format("select * from {0} WHERE Vendor like '%{1}%'", ClassName, SafeVendor))
            For Each MO As System.Management.ManagementObject In MOS.Get()
                Dim product As Win32_Product = New Win32_Product(MO)
                products.Add(product)
            Next
        End Using
        Return products
    End Function

#End Region 'Get all Managementobject instances
End Class
