' Wraps one registry branch and a base path so callers can create and delete subkeys and read and
' write string values using names relative to that path. The constructor strips a leading
' backslash from the base path and opens the base key once. That long-lived handle serves only
' subkey creation and deletion. The value and listing methods each prefix their subkey with a
' backslash, open a fresh handle through OpenRegistryKey, and close it before returning.
' OpenRegistryKey turns the stored branch and the joined path into a key, and on the current-user
' and local-machine branches it creates missing keys even for read-only opens.
Imports Microsoft.Win32

Public Class Registry

#Region "Provate members"

    ''' <summary>
    ''' private variables
    ''' </summary>
    ''' <remarks></remarks>
    Private mRegistryKey As RegistryKey
    ''' <summary>
    ''' Chooses which root OpenRegistryKey resolves paths against; a value outside the enum makes
    ''' every open return Nothing.
    ''' </summary>
    Private mMainRegistryBranch As EMainRegistryBranch
    ''' <summary>
    ''' Stored without a leading backslash, and subkeys are appended as "\name", so "Software\App"
    ''' with "Sub" gives "Software\App\Sub".
    ''' </summary>
    Private mstrBasisPath As String
    Private mstrValuename As String

#End Region 'Provate members

#Region "Public Enum"

    Public Enum EMainRegistryBranch
        HKEY_CLASSES_ROOT = 1
        HKEY_CURRENT_CONFIG = 2
        HKEY_CURRENT_USER = 3
        HKEY_LOCAL_MACHINE = 5
        HKEY_PERFORMANCE_DATA = 6
        HKEY_USERS = 7
    End Enum

#End Region 'Public Enum

#Region "Constructor"

    ''' <summary>
    ''' CORE Constructor
    ''' </summary>
    ''' <param name="RegistryKey"></param>
    ''' <param name="strBasisPath"></param>
    ''' <remarks></remarks>
    Sub New(ByVal RegistryKey As EMainRegistryBranch, ByVal strBasisPath As String, blnWritable As Boolean)
        ' Removed so the join in OpenRegistryKey never produces a path starting with a backslash;
        ' the subkey methods add their own separator instead.
        If strBasisPath.StartsWith("\") Then
            strBasisPath = strBasisPath.Substring(1)
        End If
        mMainRegistryBranch = RegistryKey
        mstrBasisPath = strBasisPath

        'open key
        mRegistryKey = OpenRegistryKey("", blnWritable)

    End Sub

#End Region 'Constructor

#Region "Public Functions"
    ''' <summary>
    ''' create a new subkey myKey\subkey
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <remarks></remarks>
    Public Sub CreateNewSubKey(ByVal strSubKey As String)
        ' CreateSubKey also opens an existing key, so repeated calls do not fail. The handle is
        ' closed at once because only the key's existence matters. This needs the base key to have
        ' been opened writable.
        Dim objNewKey As RegistryKey = mRegistryKey.CreateSubKey(strSubKey)
        If objNewKey IsNot Nothing Then objNewKey.Close()
    End Sub

    ''' <summary>
    ''' delete Subkey with all subkeys and values
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <remarks></remarks>
    Public Sub DeleteSubKey(ByVal strSubKey As String)
        ' Runs against the base handle, so strSubKey is relative to the base path and no backslash
        ' is added here.
        KeyDelete(strSubKey)
    End Sub

    ''' <summary>
    ''' set value (string)
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <param name="strValueName"></param>
    ''' <param name="strDefaultValue"></param>
    ''' <remarks></remarks>
    Public Sub SetKeyValue(ByVal strSubKey As String, ByVal strValueName As String, ByVal strDefaultValue As String)

        ' The prefix supplies the separator between base path and subkey. A subkey already
        ' starting with "\" is left as is, and an empty subkey becomes "\", giving the base path
        ' with a trailing separator.
        If Not strSubKey.StartsWith("\") Then
            strSubKey = "\" & strSubKey
        End If
        ' On the current-user and local-machine branches a missing key is created before writing;
        ' if the open yields Nothing, the value is silently not written.
        Dim objKey As RegistryKey = OpenRegistryKey(strSubKey, True)
        If objKey IsNot Nothing Then
            objKey.SetValue(strValueName, strDefaultValue)
            objKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' get value (if not available returns the default value and creates it. If return value is Nothing the key was not found
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <param name="strValueName"></param>
    ''' <param name="strDefaultValue"></param>
    ''' <returns></returns>
    ''' <remarks>Value is type string if</remarks>
    Public Function GetKeyValue(ByVal strSubKey As String, ByVal strValueName As String, ByVal strDefaultValue As String, ByVal blnCreateIfNotExists As Boolean) As String

        If Not strSubKey.StartsWith("\") Then
            strSubKey = "\" & strSubKey
        End If
        ' Writability follows blnCreateIfNotExists, so a read-only handle is used when creation
        ' was not requested.
        Dim objKey As RegistryKey = OpenRegistryKey(strSubKey, blnCreateIfNotExists)
        If objKey Is Nothing Then
            Return Nothing
        Else
            Try
                ' A missing value makes GetValue return Nothing and ToString throw, which routes
                ' control to the fallback below; non-string values come back in their ToString
                ' form.
                Return objKey.GetValue(strValueName).ToString
            Catch
                Try
                    ' strSubKey already starts with a backslash, so SetKeyValue adds no second
                    ' one. It writes through its own writable handle, and the value is then
                    ' re-read via objKey. Example: GetKeyValue("Settings", "Lang", "en", True)
                    ' with no Lang value writes "en" and returns "en". If this fails, Nothing is
                    ' returned.
                    SetKeyValue(strSubKey, strValueName, strDefaultValue)
                    Return objKey.GetValue(strValueName).ToString
                Catch
                    Return Nothing
                Finally
                    objKey.Close()
                End Try
            Finally
                objKey.Close()
            End Try
        End If

    End Function

    ''' <summary>
    ''' delete a key value
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <param name="strValueName"></param>
    ''' <remarks></remarks>
    Public Sub DeleteKeyValue(ByVal strSubKey As String, ByVal strValueName As String)


        If Not strSubKey.StartsWith("\") Then
            strSubKey = "\" & strSubKey
        End If
        Dim objKey As RegistryKey = OpenRegistryKey(strSubKey, True)
        If objKey IsNot Nothing Then
            ' DeleteValue throws when the value does not exist; the empty Catch turns that into a
            ' silent no-op, and the caller gets no indication either way.
            Try
                objKey.DeleteValue(strValueName)
            Catch
            Finally
                objKey.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' returns all subkeys to a subltkey
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <returns></returns>
    ''' <remarks>Return Nothing if the subkey is not found</remarks>
    Public Function GetAllSubKeys(ByVal strSubKey As String) As Array

        If Not strSubKey.StartsWith("\") Then
            strSubKey = "\" & strSubKey
        End If
        ' Opened read-only, but on the current-user and local-machine branches a missing subkey is
        ' created, so an empty array comes back rather than Nothing.
        Dim objKey As RegistryKey = OpenRegistryKey(strSubKey, False)
        If objKey Is Nothing Then
            Return Nothing
        Else
            Try
                ' The name array is built before Finally closes the key, so the result remains
                ' usable after the handle is closed.
                Return objKey.GetSubKeyNames
            Finally
                objKey.Close()
            End Try
        End If

    End Function

    ''' <summary>
    ''' returns all value names of a subkey
    ''' </summary>
    ''' <param name="strSubKey"></param>
    ''' <returns></returns>
    ''' <remarks>Return Nothing if the subkey is not found</remarks>
    Public Function GetAllValueNames(ByVal strSubKey As String) As Array

        If Not strSubKey.StartsWith("\") Then
            strSubKey = "\" & strSubKey
        End If
        Dim objKey As RegistryKey = OpenRegistryKey(strSubKey, False)
        If objKey Is Nothing Then
            Return Nothing
        Else
            Try
                Return objKey.GetValueNames
            Finally
                objKey.Close()
            End Try
        End If

    End Function

#End Region 'Public Functions

#Region "Tools"

    ''' <summary>
    ''' Open the Basis Key
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function OpenRegistryKey(ByVal strSubkey As String, ByVal blnWriteable As Boolean) As RegistryKey
        Dim objResult As RegistryKey = Nothing
        ' No separator is inserted here, so callers supply it: the constructor passes "" to reach
        ' the base key itself, and the public methods pass "\name".
        Dim strBasedPath As String = mstrBasisPath & strSubkey
        Dim pType As RegistryKeyPermissionCheck
        objResult = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strBasedPath, pType)
        If objResult IsNot Nothing Then
            objResult.Close()
            objResult = Nothing
        End If

        ' A branch value outside the enum matches no case, and Nothing is returned.
        Select Case mMainRegistryBranch
            Case EMainRegistryBranch.HKEY_CLASSES_ROOT
                ' OpenSubKey returns Nothing for a missing key rather than throwing. On this and
                ' the other Try-based branches, CreateSubKey therefore runs only when opening
                ' raises an exception, and a simply missing key yields Nothing.
                Try
                    objResult = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strBasedPath, blnWriteable)
                Catch
                    objResult = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(strBasedPath)
                End Try
            Case EMainRegistryBranch.HKEY_CURRENT_CONFIG
                Try
                    objResult = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(strBasedPath, blnWriteable)
                Catch
                    objResult = Microsoft.Win32.Registry.CurrentConfig.CreateSubKey(strBasedPath)
                End Try
            Case EMainRegistryBranch.HKEY_CURRENT_USER
                ' A missing key is created, that handle is closed, and the key is reopened so the
                ' returned handle has the requested writability rather than the writable handle
                ' CreateSubKey gives.
                objResult = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strBasedPath, blnWriteable)
                If objResult Is Nothing Then
                    objResult = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strBasedPath)
                    If objResult IsNot Nothing Then objResult.Close()
                    objResult = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strBasedPath, blnWriteable)

                End If
            Case EMainRegistryBranch.HKEY_LOCAL_MACHINE
                ' Same create, close and reopen sequence as the current-user branch.
                objResult = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strBasedPath, blnWriteable)
                If objResult Is Nothing Then
                    objResult = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strBasedPath)
                    If objResult IsNot Nothing Then objResult.Close()
                    objResult = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strBasedPath, blnWriteable)
                End If
            Case EMainRegistryBranch.HKEY_PERFORMANCE_DATA
                Try
                    objResult = Microsoft.Win32.Registry.PerformanceData.OpenSubKey(strBasedPath, blnWriteable)
                Catch

                    objResult = Microsoft.Win32.Registry.PerformanceData.CreateSubKey(strBasedPath)
                End Try
            Case EMainRegistryBranch.HKEY_USERS
                Try
                    objResult = Microsoft.Win32.Registry.Users.OpenSubKey(strBasedPath, blnWriteable)
                Catch

                    objResult = Microsoft.Win32.Registry.Users.CreateSubKey(strBasedPath)
                End Try
        End Select
        Return objResult

    End Function

    ''' <summary>
    ''' delete a key and all subkeys
    ''' </summary>
    ''' <param name="strKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function KeyDelete(ByVal strKey As String) As Boolean

        ' The count is taken on the base key, not on strKey. Whenever strKey exists as a child the
        ' base has at least one subkey, so DeleteSubKeyTree normally runs and removes strKey with
        ' everything beneath it.
        If mRegistryKey.SubKeyCount() > 0 Then
            mRegistryKey.DeleteSubKeyTree(strKey)
        Else
            mRegistryKey.DeleteSubKey(strKey)
        End If
        ' Reached only without an exception; a missing key or a read-only base handle surfaces as
        ' an exception from the delete calls instead.
        Return True

    End Function

#End Region 'Tools


End Class
