' Win32_ManagementObjectHelper; CIM Version 2.7.0 / Win32 Version 10.0.18362.0

Imports System.Management

''' <summary>
''' Shared helpers fill a wrapper object from a WMI object by copying every WMI property onto the
''' same-named .NET property; the instance constructor does the same copy for derived classes and
''' keeps the source object.
''' </summary>
Public MustInherit Class Win32_ManagementObjectHelper
    Private ReadOnly _ManagementObject As Management.ManagementObject


    ' definitionen ----------------------------------------------------------------------

    Public Enum Win32ClassEnum
        Win32_BIOS
        Win32_LogicalDisk
        Win32_MatherboardDevice
        Win32_OperatingSystem
        Win32_Processor
        Win32_Product
        Win32_NetworkAdapter
    End Enum


    ' methoden --------------------------------------------------------------------------

    Public Shared Sub CreateWin32Instance(Instance As Object, ManagementObject As ManagementObject, Win32Class As Win32ClassEnum)
        Try
            Dim className As String = GetWin32ClassName(Win32Class)

            ' Guards against wrapping a WMI object of another class, where property names would
            ' not match the target type.
            If ManagementObject.Path.ClassName <> className Then
                Throw New ArgumentException(String.Format("ManagementObject is not of class {0}", className))
            End If


            For Each Prop As PropertyData In ManagementObject.Properties
                ' Late-bound set by name: a WMI property with no matching writable property on
                ' Instance throws, and the loop stops there, leaving later properties unset.
                CallByName(Instance, Prop.Name, vbSet, GetCLRPropValue(Instance, Prop))
            Next
        Catch ex As ArgumentNullException
            Throw
        Catch ex As ArgumentException
            Throw
        Catch ex As Exception
            ' Any failure other than an argument error is shown in a message box and not rethrown,
            ' so the caller gets a partly filled instance.
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Shared Function GetCLRPropValue(Instance As Object, prop As System.Management.PropertyData) As Object
        Dim retval As Object = prop.Value

        ' AndAlso short-circuits, so the reflection lookup runs only for non-null CIM DateTime
        ' values; a target typed as String keeps the raw DMTF text.
        If retval IsNot Nothing AndAlso prop.Type = CimType.DateTime AndAlso Instance.GetType().GetProperty(prop.Name).PropertyType Is GetType(DateTime) Then
            retval = ManagementDateTimeConverter.ToDateTime(CStr(retval))
        End If

        Return retval
    End Function
    ''' <summary>
    ''' Maps the enum to the exact WMI class name compared against ManagementObject.Path.ClassName;
    ''' a new enum member needs a case here or callers get NotImplementedException.
    ''' </summary>
    Public Shared Function GetWin32ClassName(Win32Class As Win32ClassEnum) As String
        Select Case Win32Class
            Case Win32ClassEnum.Win32_BIOS
                Return "Win32_BIOS"
            Case Win32ClassEnum.Win32_LogicalDisk
                Return "Win32_LogicalDisk"
            Case Win32ClassEnum.Win32_MatherboardDevice
                ' The enum member's spelling differs from the returned WMI class name, so only the
                ' string matters for the class check.
                Return "Win32_MotherboardDevice"
            Case Win32ClassEnum.Win32_OperatingSystem
                Return "Win32_OperatingSystem"
            Case Win32ClassEnum.Win32_Processor
                Return "Win32_Processor"
            Case Win32ClassEnum.Win32_Product
                Return "Win32_Product"
            Case Win32ClassEnum.Win32_NetworkAdapter
                Return "Win32_NetworkAdapter"
            Case Else
                Throw New NotImplementedException(String.Format("Unknown Win32 class {0}", Win32Class))
        End Select
    End Function
    Public Sub New(ManagementObject As Management.ManagementObject, Win32Class As Win32ClassEnum)
        Try
            Dim className As String = GetWin32ClassName(Win32Class)

            If ManagementObject.Path.ClassName <> className Then
                Throw New ArgumentException(String.Format("ManagementObject is not of class {0}", className))
            End If

            ' set all props
            For Each Prop In ManagementObject.Properties
                ' Unlike CreateWin32Instance, values are set raw, with no DateTime conversion.
                CallByName(Me, Prop.Name, vbSet, Prop.Value)
            Next


            ' save mo
            _ManagementObject = ManagementObject
        Catch ex As ArgumentNullException
            Throw
        Catch ex As ArgumentException
            Throw
        Catch ex As Exception
            ' The ManagementObject field is assigned only after all properties are set, so after
            ' any failure it stays Nothing.
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
