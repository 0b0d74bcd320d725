Imports System.Text
Imports Microsoft.Win32

Namespace RegistryTools

''' <summary>
''' Provides simple methods to both 32-bit and 64-bit Windows axis of
''' Systems Registry.
''' </summary>
<CLSCompliant(False)>
Public Class RegistryKey

#Region "Class Members"
    Private Declare Function RegOpenKeyEx Lib "Advapi32.dll" _
    Alias "RegOpenKeyEx" (ByVal hKey As UIntPtr, _
        ByVal lpSubKey As String, _
        ByVal ulOptions As UInteger, _
        ByVal samDesired As Integer, _
        ByRef phkResult As Integer) _
        As UInteger

    Private Declare Function RegCloseKey Lib "Advapi32.dll" _
    Alias "RegCloseKey" (ByVal hKey As Integer) _
        As UInteger

    Declare Function RegQueryValueEx Lib "advapi32.dll" _
        Alias "RegQueryValueEx" _
            (ByVal hKey As Integer, _
             ByVal lpValueName As String, _
             ByVal lpReserved As Integer, _
             ByRef lpType As UInteger, _
             ByVal lpData As System.Text.StringBuilder, _
             ByRef lpcbData As UInteger) _
        As Integer

    ReadOnly _RegistryKey As Microsoft.Win32.RegistryKey
    ReadOnly _MainRegistryHive As RegistryHive
    ReadOnly _strBasisPath As String


#End Region 'Class Members

#Region "Public/Shared Methods"
#Region "Shared constants"
    ''' <summary>
    ''' Predefined root handles in the form RegOpenKeyEx expects.
    ''' </summary>
    Public NotInheritable Class RegHive
        Public Shared HKEY_LOCAL_MACHINE As UIntPtr = New UIntPtr(&H80000002UI)
        Public Shared HKEY_CURRENT_USER As UIntPtr = New UIntPtr(&H80000001UI)

        Private Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Access mask bits for the samDesired argument of RegOpenKeyEx. WOW64_64Key and WOW64_32Key
    ''' pick the registry view and are combined with QueryValue, e.g. &amp;H1 Or &amp;H100 =
    ''' &amp;H101. Read and Execute have the same value.
    ''' </summary>
    Public Enum RegSAM
        QueryValue = &H1
        SetValue = &H2
        CreateSubKey = &H4
        EnumerateSubKeys = &H8
        Notify = &H10
        CreateLink = &H20
        WOW64_32Key = &H200
        WOW64_64Key = &H100
        WOW64_Res = &H300
        Read = &H20019
        Write = &H20006
        Execute = &H20019
        AllAccess = &HF003F
    End Enum

#End Region 'Shared constants

#Region "Get key"
    ''' <summary>
    ''' Returns String value for the registry
    ''' from the 64-bit axis of the registry
    ''' </summary>
    ''' <param name="RegistryHive">The hive to query.</param>
    ''' <param name="KeyName">The name of the key to query.</param>
    ''' <param name="PropertyName">The property name to query.</param>
    ''' <returns>The String value if found; <c>null</c> otherwise.</returns>
    Public Shared Function GetRegKey64(RegistryHive As RegistryHive, KeyName As String, PropertyName As String) As String
        ' RegistryHive values hold the Win32 predefined handles as signed Integers, e.g.
        ' LocalMachine = -2147483646. Widening to Long sign-extends it, and the mask restores
        ' &H80000002 before the UIntPtr is built.
        Return GetRegKey64(New UIntPtr(CULng(CLng(RegistryHive) And &HFFFFFFFFL)), KeyName, RegSAM.WOW64_64Key, PropertyName)
    End Function

    ''' <summary>
    ''' Returns String value for the registry
    ''' from the 32-bit axis of the registry
    ''' </summary>
    ''' <param name="RegistryHive">The hive to query.</param>
    ''' <param name="KeyName">The name of the key to query.</param>
    ''' <param name="PropertyName">The property name to query.</param>
    ''' <returns>The String value if found; <c>null</c> otherwise.</returns>
    Public Shared Function GetRegKey32(RegistryHive As RegistryHive, KeyName As String, PropertyName As String) As String
        ' Same conversion as GetRegKey64. Only the view flag differs, so both views share the
        ' private overload.
        Return GetRegKey64(New UIntPtr(CULng(CLng(RegistryHive) And &HFFFFFFFFL)), KeyName, RegSAM.WOW64_32Key, PropertyName)
    End Function
#End Region 'Get key

#End Region 'Public/Shared Methods

#Region "Private/Call Methods"
    ''' <summary>
    ''' Returns Nothing only when the key cannot be opened. The result of RegQueryValueEx is not
    ''' checked, so a missing value gives the empty string.
    ''' </summary>
    Private Shared Function GetRegKey64(inHive As UIntPtr, inKeyName As String, in32or64key As RegSAM, inPropertyName As String) As String
        Dim hkResult As Integer = 0

        Try
            Dim lResult As UInteger = RegOpenKeyEx(inHive, inKeyName, 0, CInt(RegSAM.QueryValue) Or CInt(in32or64key), hkResult)
            If lResult <> 0 Then
                Return Nothing
            End If

            Dim lpType As UInteger = 0
            ' lpcbData goes in as the buffer size and comes back as the size of the data. Keep it
            ' in step with the StringBuilder capacity.
            Dim lpcbData As UInteger = 1024
            Dim lpData As New System.Text.StringBuilder(1024)

            RegQueryValueEx(hkResult, inPropertyName, 0, lpType, lpData, lpcbData)

            Return lpData.ToString()
        Finally
            ' hkResult stays 0 when RegOpenKeyEx fails, so only a handle that was opened gets
            ' closed.
            If hkResult <> 0 Then
                RegCloseKey(hkResult)
            End If
        End Try
    End Function
#End Region 'Private/Call Methods

#Region "Constructor"

    ''' <summary>
    ''' CORE Constructor
    ''' </summary>
    ''' <param name="MainRegistryHive">Main Registry key</param>
    ''' <param name="strBasisPath">Start folder</param>
    ''' <param name="strBasisPath">Can the created key hndled?</param>
    ''' <remarks></remarks>
    Public Sub New(MainRegistryHive As Microsoft.Win32.RegistryHive, strBasisPath As String, blnWritable As Boolean, blnCreateNew As Boolean)
        ' Normalises the base path so sub keys are appended without a separator, e.g.
        ' "\Software\App" becomes "Software\App\". Any exception is shown and swallowed, leaving
        ' _RegistryKey as Nothing. _RegistryKey is also Nothing when the key is missing and
        ' blnCreateNew is False.
        Try
            If strBasisPath.StartsWith("\") Then
                strBasisPath = strBasisPath.Substring(1)
            End If
            If Not strBasisPath.EndsWith("\") Then
                strBasisPath = strBasisPath & "\"
            End If

            _MainRegistryHive = MainRegistryHive
            _strBasisPath = strBasisPath

            'open key
            _RegistryKey = OpenCreateSubKey(MainRegistryHive, strBasisPath, String.Empty, blnWritable, blnCreateNew)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region 'Constructor

#Region "Public Functions"

    ''' <summary>
    ''' Create a new subkey myKey\subkey
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey</param>
    ''' <returns>RegistryKey object</returns>
    ''' <remarks></remarks>
    Public Function CreateSubKey(strSubKey As String) As Microsoft.Win32.RegistryKey

        Try
            ' Relative to the base key. This needs the constructor to have opened it writable;
            ' otherwise the error is shown and Nothing is returned.
            Return _RegistryKey.CreateSubKey(strSubKey)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function 'CreateSubKey

    ''' <summary>
    ''' Delete Subkey with all subkeys and values
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey to delete</param>
    ''' <remarks></remarks>
    Public Sub DeleteSubKey(strSubKey As String)

        Try
            'How many subkeys?
            If _RegistryKey.SubKeyCount > 0 Then
                _RegistryKey.DeleteSubKeyTree(strSubKey)
            Else
                _RegistryKey.DeleteSubKey(strSubKey)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub 'DeleteSubKey()

    ''' <summary>
    ''' Set value (string)
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey to delete</param>
    ''' <param name="strValueName">Key to set value</param>
    ''' <param name="strDefaultValue">Default string value if key to set does not exist</param>
    ''' <returns>Results if operation was successful or the key did not exist</returns>
    ''' <remarks></remarks>
    Public Function SetKeyValue(strSubKey As String, strValueName As String, strDefaultValue As String) As Boolean
        Dim blnResult As Boolean = False

        Try
            If strSubKey.StartsWith("\") Then
                strSubKey = strSubKey.Substring(1)
            End If
            ' Always opened writable and created when missing, so setting a value also creates the
            ' sub key path.
            Dim objKey As Microsoft.Win32.RegistryKey = OpenCreateSubKey(_MainRegistryHive, _strBasisPath, strSubKey, True, True)
            If objKey Is Nothing Then
                Return False
            End If
            'Set value
            objKey.SetValue(strValueName, strDefaultValue)
            objKey.Close()
            blnResult = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return blnResult

    End Function 'SetKeyValue

    ''' <summary>
    '''  Get value (if not available returns the default value and creates it. If return value nothing the key was not found.
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey to read</param>
    ''' <param name="strValueName">Valuename the read value</param>
    ''' <param name="strDefaultValue">Default string value if key to set does not exist</param>
    ''' <param name="blnWritable">Is read key writable</param>
    ''' <param name="blnCreateIfNotExists">Create key if Is read key 'f not exists</param>
    ''' <returns>Return Nothing if key is not found</returns>
    ''' <remarks>Value have type string</remarks>
    Public Function GetKeyValue(strSubKey As String, strValueName As String, strDefaultValue As String, blnWritable As Boolean, blnCreateIfNotExists As Boolean) As String
        Dim objKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            If strSubKey.StartsWith("\") Then
                strSubKey = strSubKey.Substring(1)
            End If
            ' When the key is missing and blnCreateIfNotExists is False, Nothing is returned and
            ' no default is written.
            objKey = OpenCreateSubKey(_MainRegistryHive, _strBasisPath, strSubKey, blnWritable, blnCreateIfNotExists)

            If objKey Is Nothing Then
                Return Nothing
            Else
                ' A missing value makes GetValue return Nothing. ToString then throws, and the
                ' Catch below writes strDefaultValue and reads it back through the same open
                ' handle.
                Return objKey.GetValue(strValueName).ToString
            End If

        Catch
            'Error
            'Try to write valueto the key
            Try
                SetKeyValue(strSubKey, strValueName, strDefaultValue)
                Return objKey.GetValue(strValueName).ToString
            Catch ex As Exception
                'There is no possibility to make this step.
                MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try

        Finally
            If objKey IsNot Nothing Then
                objKey.Close()
            End If

        End Try

    End Function 'GetKeyValue

    ''' <summary>
    ''' Delete a key value
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey to read</param>
    ''' <param name="strValueName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteKeyValue(strSubKey As String, strValueName As String) As Boolean
        Dim blnResult As Boolean = True

        If strSubKey.StartsWith("\") Then
            strSubKey = strSubKey.Substring(1)
        End If
        ' Opened writable but never created. A missing sub key returns True, and a missing value
        ' returns False.
        Dim objKey As Microsoft.Win32.RegistryKey = OpenCreateSubKey(_MainRegistryHive, _strBasisPath, strSubKey, True, False)
        If objKey IsNot Nothing Then
            Try
                objKey.DeleteValue(strValueName)
            Catch
                blnResult = False
            Finally
                objKey.Close()
            End Try
        End If

        Return blnResult

    End Function 'DeleteKeyValue()

    ''' <summary>
    ''' Returns all subkeys to a subkey
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey to read</param>
    ''' <returns>Returns one-dimensional array of type string containing all subkey names. Return Nothing if the subkey is not found</returns>
    ''' <remarks>Return Nothing if the subkey is not found</remarks>
    Public Function GetAllSubKeys(strSubKey As String) As String()
        Dim objKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            If strSubKey.StartsWith("\") Then
                strSubKey = strSubKey.Substring(1)
            End If
            ' Never creates the key. A missing key gives Nothing with no message; only exceptions
            ' are shown.
            objKey = OpenCreateSubKey(_MainRegistryHive, _strBasisPath, strSubKey, False, False)

        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If objKey Is Nothing Then
            Return Nothing
        Else
            Return objKey.GetSubKeyNames()
        End If

    End Function 'GetAllSubkeys

    ''' <summary>
    ''' Returns all value names of a subkey
    ''' </summary>
    ''' <param name="strSubKey">Name of subkey to read</param>
    ''' <returns>Returns one-dimensional array of type string containing all value names. Return Nothing if the subkey is not found</returns>
    Public Function GetAllValueNames(strSubKey As String) As String()
        Dim objKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            If strSubKey.StartsWith("\") Then
                strSubKey = strSubKey.Substring(1)
            End If
            objKey = OpenCreateSubKey(_MainRegistryHive, _strBasisPath, strSubKey, False, False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If objKey Is Nothing Then
            Return Nothing
        Else
            Return objKey.GetValueNames
        End If

    End Function 'GetAllValueNames

    ''' <summary>
    ''' Rename subkey
    ''' </summary>
    ''' <param name="parentKey">Parent RegistryKey</param>
    ''' <param name="subKeyName">Old subkey name to rename</param>
    ''' <param name="newSubKeyName">New subkey name</param>
    ''' <returns>Return True if succeeded, False otherwise</returns>
    Public Shared Function RenameSubKey(parentKey As Microsoft.Win32.RegistryKey, subKeyName As String, newSubKeyName As String) As Boolean
        ' Copy runs before delete, so the data exists under the new name before the old tree goes.
        ' parentKey must be writable for both steps. Errors are only shown, and True is returned
        ' in every case.
        Try
            CopyKey(parentKey, subKeyName, newSubKeyName)
            parentKey.DeleteSubKeyTree(subKeyName)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return True
    End Function 'RenameSubKey

    ''' <summary>
    ''' Copy key
    ''' </summary>
    ''' <param name="ParentRegistryKey">Parent RegistryKey</param>
    ''' <param name="strKeyNameToCopy">Name of key to copy</param>
    ''' <param name="strNewKeyName">Name of key to copy to</param>
    ''' <returns>Return True if succeeded, False otherwise</returns>
    Public Shared Function CopyKey(ParentRegistryKey As Microsoft.Win32.RegistryKey, strKeyNameToCopy As String, strNewKeyName As String) As Boolean
        Try
            'Create new key
            Dim objRegistryKey As Microsoft.Win32.RegistryKey = ParentRegistryKey.CreateSubKey(strNewKeyName)
            ' The source is opened read-only; only the destination needs write access.
            RecurseCopyKey(ParentRegistryKey.OpenSubKey(strKeyNameToCopy), objRegistryKey)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return True

    End Function 'CopyKey

    ''' <summary>
    ''' This is the actual function…it handles the recursion.
    ''' Don’t pass it paths, give it RegistryKeys.
    ''' </summary>
    ''' <param name="SourceRegistryKey">RegistryKey to copy</param>
    ''' <param name="DestinationRegistryKey">RegistryKey to copy to</param>
    Private Shared Sub RecurseCopyKey(SourceRegistryKey As Microsoft.Win32.RegistryKey, DestinationRegistryKey As Microsoft.Win32.RegistryKey)
        ' Each level catches its own errors. A failure in one subtree is shown and ends that
        ' level, while the parent loop goes on with the next sibling.
        Try
            ' get all the values under this key
            Dim valueNames() As String = SourceRegistryKey.GetValueNames()

            ' copy all the values to the destination key
            Dim i As Integer
            For i = 0 To valueNames.Length - 1 Step 1
                Dim valueName As String = valueNames(i)
                Dim objValue As Object = SourceRegistryKey.GetValue(valueName)
                ' Passing the source kind keeps the stored type, such as DWord or Binary, instead
                ' of letting SetValue infer one from the object.
                Dim valueKind As Microsoft.Win32.RegistryValueKind = SourceRegistryKey.GetValueKind(valueName)

                DestinationRegistryKey.SetValue(valueName, objValue, valueKind)
            Next i

            ' note that because of the recursive nature of this function
            ' the following line of code causes us to recurse down the
            '  tree of subkeys AFTER the call to getValueNames(), thus
            ' resulting in a depth-last search of all the values in
            ' the registry

            For Each subKeyName As String In SourceRegistryKey.GetSubKeyNames()
                ' get the source subkey
                Dim srckey As Microsoft.Win32.RegistryKey = SourceRegistryKey.OpenSubKey(subKeyName)

                ' create the destination subkey
                Dim destkey As Microsoft.Win32.RegistryKey = DestinationRegistryKey.CreateSubKey(subKeyName)

                ' recurse!
                RecurseCopyKey(srckey, destkey)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub 'End Sub RecurseCopyKey

    ''' <summary>
    ''' Joins base path and sub key with exactly one backslash and opens the result under the given
    ''' hive. Returns Nothing for an unlisted hive, for a key that cannot be opened when
    ''' blnCreateNew is False, or when creation throws.
    ''' </summary>
    Public Shared Function OpenCreateSubKey(RegistryHive As Microsoft.Win32.RegistryHive, strBasisPath As String, strSubKey As String, blnWriteable As Boolean, blnCreateNew As Boolean) As Microsoft.Win32.RegistryKey
        Dim objResult As Microsoft.Win32.RegistryKey
        Dim objCurrentPath As Microsoft.Win32.RegistryKey


        If Not strBasisPath.EndsWith("\") Then
            strBasisPath = strBasisPath & "\"
        End If
        If strSubKey.StartsWith("\") Then
            strSubKey = strSubKey.Substring(1)
        End If


        Dim strBasedPath As String = strBasisPath & strSubKey
        Select Case RegistryHive
            Case RegistryHive.ClassesRoot
                objCurrentPath = Microsoft.Win32.Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                objCurrentPath = Microsoft.Win32.Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                objCurrentPath = Microsoft.Win32.Registry.CurrentUser
            Case RegistryHive.PerformanceData
                objCurrentPath = Microsoft.Win32.Registry.PerformanceData
            Case RegistryHive.LocalMachine
                objCurrentPath = Microsoft.Win32.Registry.LocalMachine
            Case RegistryHive.DynData
                objCurrentPath = Microsoft.Win32.Registry.PerformanceData
            Case RegistryHive.Users
                objCurrentPath = Microsoft.Win32.Registry.Users
            Case Else
                'Error
                Return Nothing
        End Select


        Dim objTestKey As Microsoft.Win32.RegistryKey = Nothing
        Dim pType As Microsoft.Win32.RegistryKeyPermissionCheck

        Try
            objTestKey = objCurrentPath.OpenSubKey(strBasedPath, pType)
        Catch ex As Exception
        End Try

        objResult = Nothing
        Try
            ' OpenSubKey returns Nothing for a missing key. Exceptions are swallowed too, so a
            ' denied open and a missing key look the same here.
            objResult = objCurrentPath.OpenSubKey(strBasedPath, blnWriteable)
        Catch
        End Try

        If objResult Is Nothing Then
            If blnCreateNew Then
                'Try to create it?
                Try
                    ' CreateSubKey gives a writable handle whatever blnWriteable requested.
                    objResult = objCurrentPath.CreateSubKey(strBasedPath)
                Catch ex As Exception
                    Return Nothing
                End Try
            End If
        End If

        Return objResult

    End Function 'OpenCreateSubKey

#End Region 'Tools

End Class

End Namespace
