Imports Microsoft.Win32
Imports System.Text
Imports System.Windows.Forms

Namespace Datenbanken.RegistryTools
    ''' <summary>
    ''' Registry-Objekte bearbeiten
    ''' </summary>
    <CLSCompliant(False)>
    Public Class RegistryKey
        Private ReadOnly _RegistryKey As Microsoft.Win32.RegistryKey
        Private ReadOnly _MainRegistryHive As RegistryHive
        ''' <summary>
        ''' Always ends with a backslash and never starts with one, so subkey names can be appended
        ''' directly.
        ''' </summary>
        Private ReadOnly _strBasisPath As String

        ''' <summary>
        ''' Holt einen Key aus der Registry.
        ''' </summary>
        ''' <param name="RegistryHive">Hauptstruktur</param>
        ''' <param name="KeyName">Key-Pfad ohne den Root-Key</param>
        ''' <param name="PropertyName">Name des gesuchten Wertes</param>
        Public Shared Function GetRegKey64(ByVal RegistryHive As RegistryHive, ByVal KeyName As String, ByVal PropertyName As String) As String
            ' The RegistryHive value is the predefined root handle, but as an Integer it is
            ' negative. Masking its Long form with &HFFFFFFFF keeps the low 32 bits so that CUInt
            ' does not overflow. For example, LocalMachine is -2147483646, which becomes
            ' 2147483650 (&H80000002). This overload always reads the 64-bit view.
            Return GetRegKey64(New UIntPtr(CUInt(CLng(RegistryHive) And &HFFFFFFFFL)), KeyName, RegSAM.WOW64_64Key, PropertyName)
        End Function

        ''' <summary>
        ''' Same as GetRegKey64 but forces the 32-bit registry view.
        ''' </summary>
        Public Shared Function GetRegKey32(ByVal RegistryHive As RegistryHive, ByVal KeyName As String, ByVal PropertyName As String) As String
            Return GetRegKey64(New UIntPtr(CUInt(CLng(RegistryHive) And &HFFFFFFFFL)), KeyName, RegSAM.WOW64_32Key, PropertyName)
        End Function

        ''' <summary>
        ''' Opens the key read-only in the requested view and returns the value as text. Returns
        ''' Nothing when the key cannot be opened.
        ''' </summary>
        Private Shared Function GetRegKey64(ByVal inHive As UIntPtr, ByVal inKeyName As String, ByVal in32or64key As RegSAM, ByVal inPropertyName As String) As String
            'Holt einen Key aus der Registry.
            'Übergabeparameter:
            'UIntPtr in Hive = Übergabe eines Root-Keys. Es kann einer der Keys folgender Klasse verwendet werden:
            'RegHive.HKEY_LOCAL_MACHINE
            'RegHive.HKEY_CURRENT_USER

            'String KeyName = Der Key, dessen Wert gefordert ist (nur Key-Pfad, ohne den Root-Key)
            'RegSAM in32or64key = Nach welcher Verteilung der Key gefragt ist
            'RegSAM.WOW64_32Key = 32-bit Verteilung
            'RegSAM.WOW64_64Key = 64-bit Verteilung

            'String inPropertyName = assoziierter Name des gesuchten Keys

            Dim hResult As UInteger
            Dim lValueType As UInteger
            Dim hKey As Integer
            Dim lbuff As UInteger
            Dim regValue As StringBuilder

            Try
                ' QueryValue combined with a WOW64 flag selects the registry view; a result of
                ' zero means success.
                hResult = RegistryKey.RegOpenKeyEx(inHive, inKeyName, 0, CInt(RegSAM.QueryValue) Or CInt(in32or64key), hKey)
                If hResult = 0 Then   'open the key
                    lValueType = 0
                    lbuff = 1024
                    regValue = New StringBuilder(1024)
                    'Read the value
                    If RegistryKey.RegQueryValueEx(hKey, inPropertyName, 0, lValueType, regValue, lbuff) <> 0 Then
                        Return Nothing
                    End If
                    Return regValue.ToString
                Else
                    Return Nothing
                End If
            Finally
                'Close the key
                If hKey <> 0 Then
                    RegistryKey.RegCloseKey(hKey)
                End If
            End Try
        End Function

#Region "API Deklarationen"

        ''' <summary>
        ''' RegOpenKeyEx
        ''' Öffnet einen Key in der Registry
        ''' </summary>
        Private Declare Function RegOpenKeyEx Lib "Advapi32.dll" (ByVal hKey As UIntPtr, ByVal lpSubKey As String, ByVal ulOptions As UInteger, ByVal samDesired As Integer, ByRef phkResult As Integer) As UInteger

        ''' <remarks>
        ''' RegCloseKey
        ''' Schließt einen geöffneten Key in der Registry
        ''' </remarks>
        Private Declare Function RegCloseKey Lib "Advapi32.dll" (ByVal hKey As Integer) As UInteger

        ''' <remarks>
        ''' RegQueryValueEx
        ''' Liest einen bestimmten Wert aus der Registry
        ''' </remarks>
        Public Declare Function RegQueryValueEx Lib "advapi32.dll" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As UInteger, ByVal lpData As StringBuilder, ByRef lpcbData As UInteger) As Integer

        ''' <summary>
        ''' Konstanten für den Registry-Zugriff
        ''' </summary>
        Public NotInheritable Class RegHive
            ''' <summary>
            ''' Predefined root handles for the native API; they match the RegistryHive values.
            ''' </summary>
            Public Shared HKEY_LOCAL_MACHINE As UIntPtr = New UIntPtr(&H80000002UI)
            Public Shared HKEY_CURRENT_USER As UIntPtr = New UIntPtr(&H80000001UI)
            Private Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Access mask bits for RegOpenKeyEx. WOW64_32Key and WOW64_64Key choose the view, and
        ''' &amp;H20000 is the standard read-control right.
        ''' </summary>
        Public Enum RegSAM As Integer
            QueryValue = &H1
            SetValue = &H2
            CreateSubKey = &H4
            EnumerateSubKeys = &H8
            Notify = &H10
            CreateLink = &H20
            WOW64_32Key = &H200
            WOW64_64Key = &H100
            WOW64_Res = &H300

            Read = &H20000 Or QueryValue Or EnumerateSubKeys Or Notify
            Write = &H20000 Or SetValue Or CreateSubKey
            Execute = Read
            AllAccess = &HF0000 Or QueryValue Or SetValue Or CreateSubKey Or EnumerateSubKeys Or Notify Or CreateLink
        End Enum

#End Region

        ''' <summary>
        ''' Normalises the base path to have no leading and exactly one trailing backslash, then
        ''' opens it. Errors are shown in a message box instead of being thrown, so _RegistryKey can
        ''' stay Nothing. CreateSubKey and DeleteSubKey use it directly.
        ''' </summary>
        Public Sub New(ByVal MainRegistryHive As RegistryHive, ByVal strBasisPath As String, ByVal blnWritable As Boolean, ByVal blnCreateNew As Boolean)
            Try
                If strBasisPath.StartsWith("\") Then
                    strBasisPath = strBasisPath.Substring(1)
                End If

                If Not strBasisPath.EndsWith("\") Then
                    strBasisPath += "\"
                End If

                Me._MainRegistryHive = MainRegistryHive
                Me._strBasisPath = strBasisPath

                ' HauptRegistryKey initialisieren
                Me._RegistryKey = OpenCreateSubKey(MainRegistryHive, strBasisPath, String.Empty, blnWritable, blnCreateNew)

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Neues SubKey anlegen.
        ''' </summary>
        ''' <param name="strSubKey">Name des SubKeys</param>
        Public Function CreateSubKey(ByVal strSubKey As String) As Microsoft.Win32.RegistryKey
            Try
                'Siehe Klasse
                Return Me._RegistryKey.CreateSubKey(strSubKey)
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' SubKey löschen.
        ''' </summary>
        ''' <param name="strSubKey">Name des SubKeys</param>
        Public Sub DeleteSubKey(ByVal strSubKey As String)
            Try
                ' DeleteSubKeyTree removes the named key with everything below it, whereas
                ' DeleteSubKey throws if the named key still has children.
                If Me._RegistryKey.SubKeyCount > 0 Then
                    'Mit Unterzweige & Blätter löschen
                    Me._RegistryKey.DeleteSubKeyTree(strSubKey)
                Else
                    'Nur löschen!
                    Me._RegistryKey.DeleteSubKey(strSubKey)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Einen bestimmten SubKey mit Werte erstellen
        ''' </summary>
        ''' <param name="strSubKey">Name des SubKeys</param>
        ''' <param name="strValueName">Name des Wertes</param>
        ''' <param name="strDefaultValue">Wert selbst</param>
        Public Function SetKeyValue(ByVal strSubKey As String, ByVal strValueName As String, ByVal strDefaultValue As String) As Boolean
            ' Writes a string value. Returns False only when the key could not be opened or
            ' created, or when an exception occurred.
            Dim blnIsValid As Boolean = False

            Try
                If strSubKey.StartsWith("\") Then
                    strSubKey = strSubKey.Substring(1)
                End If

                ' The key is reopened from the base path on every call rather than taken from
                ' _RegistryKey, so writing works even when the base key was opened read-only.
                Dim regsubkey = Me.OpenCreateSubKey(Me._MainRegistryHive, Me._strBasisPath, strSubKey, True, True)

                If regsubkey IsNot Nothing Then
                    Try
                        regsubkey.SetValue(strValueName, strDefaultValue)
                    Finally
                        regsubkey.Close()
                    End Try

                    blnIsValid = True
                End If
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

            Return blnIsValid
        End Function

        ''' <summary>
        ''' Liefert den Wert eines Schlüssels.
        ''' </summary>
        ''' <param name="strSubKey">Pfad</param>
        ''' <param name="strValueName">Name des Wertes</param>
        ''' <param name="strDefaultValue">Vorgabewert</param>
        ''' <param name="blnWritable">Ob der Schlüssel beschreibbar sein soll</param>
        ''' <returns>Wert des Schlüssels</returns>
        Public Function GetKeyValue(ByVal strSubKey As String, ByVal strValueName As String, ByVal strDefaultValue As String, ByVal blnWritable As Boolean, ByVal blnCreateIfNotExists As Boolean) As String
            ' A missing value makes GetValue return Nothing and ToString throw, which lands in the
            ' Catch. There the default is written through SetKeyValue and then read back. If the
            ' key itself cannot be opened, Nothing is returned.
            Dim sKeyValue As String
            Dim regsubkey As Microsoft.Win32.RegistryKey = Nothing

            Try
                If strSubKey.StartsWith("\") Then
                    strSubKey = strSubKey.Substring(1)
                End If

                regsubkey = Me.OpenCreateSubKey(Me._MainRegistryHive, Me._strBasisPath, strSubKey, blnWritable, blnCreateIfNotExists)

                If regsubkey Is Nothing Then
                    'Kein Wert gefunden
                    sKeyValue = Nothing
                Else
                    sKeyValue = regsubkey.GetValue(strValueName).ToString()
                End If
            Catch ' bei Fehlschlagen
                Try
                    ' neuen Key anlegen
                    Me.SetKeyValue(strSubKey, strValueName, strDefaultValue)
                    sKeyValue = regsubkey.GetValue(strValueName).ToString()
                Catch ex2 As Exception
                    System.Windows.Forms.MessageBox.Show(ex2.Message, My.Application.Info.AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    sKeyValue = Nothing
                End Try
            Finally
                If regsubkey IsNot Nothing Then
                    regsubkey.Close()
                End If
            End Try

            Return sKeyValue
        End Function

        ''' <summary>
        ''' Löscht einen Wert aus dem Key.
        ''' </summary>
        ''' <param name="strSubKey">Pfad</param>
        ''' <param name="strValueName">Name des Wertes</param>
        ''' <returns>Erfolg</returns>
        Public Function DeleteKeyValue(ByVal strSubKey As String, ByVal strValueName As String) As Boolean
            ' Starts as True, so a key that cannot be opened counts as success. Only a failing
            ' DeleteValue, for example when the value does not exist, yields False.
            Dim blnValueDeleted As Boolean = True

            If strSubKey.StartsWith("\") Then
                strSubKey = strSubKey.Substring(1)
            End If

            Dim regsubkey = Me.OpenCreateSubKey(Me._MainRegistryHive, Me._strBasisPath, strSubKey, True, False)

            If regsubkey IsNot Nothing Then
                Try
                    regsubkey.DeleteValue(strValueName)
                Catch
                    blnValueDeleted = False
                Finally
                    regsubkey.Close()
                End Try
            End If

            Return blnValueDeleted
        End Function

        ''' <summary>
        ''' Returns a String Array of SubKeys
        ''' </summary>
        ''' <param name="strSubKey">Pfad</param>
        Public Function GetAllSubKeys(ByVal strSubKey As String) As String()
            ' Opened read-only and never created, so a path that does not exist returns Nothing.
            Dim regsubkey As Microsoft.Win32.RegistryKey = Nothing

            Try
                If strSubKey.StartsWith("\") Then
                    strSubKey = strSubKey.Substring(1)
                End If

                regsubkey = Me.OpenCreateSubKey(Me._MainRegistryHive, Me._strBasisPath, strSubKey, False, False)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

            If regsubkey Is Nothing Then
                Return Nothing
            Else
                Try
                    Return regsubkey.GetSubKeyNames()
                Finally
                    regsubkey.Close()
                End Try
            End If
        End Function

        ''' <summary>
        ''' Returns a String Array of Values
        ''' </summary>
        ''' <param name="strSubKey">Pfad</param>
        Public Function GetAllValueNames(ByVal strSubKey As String) As String()
            Dim regsubkey As Microsoft.Win32.RegistryKey = Nothing

            Try
                If strSubKey.StartsWith("\") Then
                    strSubKey = strSubKey.Substring(1)
                End If

                regsubkey = Me.OpenCreateSubKey(Me._MainRegistryHive, Me._strBasisPath, strSubKey, False, False)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Try

            If regsubkey Is Nothing Then
                Return Nothing
            Else
                Try
                    Return regsubkey.GetValueNames()
                Finally
                    regsubkey.Close()
                End Try
            End If
        End Function

        ''' <summary>
        ''' The registry has no rename operation, so the whole tree is copied under the new name and
        ''' the old one is then deleted if the copy succeeded. Errors go to a message box, and the result is True on every
        ''' path.
        ''' </summary>
        Public Shared Function RenameSubKey(ByVal parentKey As Microsoft.Win32.RegistryKey, _
                        ByVal subKeyName As String, _
                        ByVal newSubKeyName As String) As Boolean
            Try
                ' The copy must run before the delete, because the source tree no longer exists
                ' afterwards.
                If CopyKey(parentKey, subKeyName, newSubKeyName) Then
                    parentKey.DeleteSubKeyTree(subKeyName)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Creates or opens the destination under the same parent, then copies all values and
        ''' subkeys. The source is opened read-only. Errors raised inside the recursion are passed
        ''' up, shown here and make the result False.
        ''' </summary>
        Public Shared Function CopyKey(ByVal ParentRegistryKey As Microsoft.Win32.RegistryKey, ByVal strKeyNameToCopy As String, ByVal strNewKeyName As String) As Boolean
            Try
                Using DestinationRegistryKey As Microsoft.Win32.RegistryKey = ParentRegistryKey.CreateSubKey(strNewKeyName)
                    Using SourceRegistryKey As Microsoft.Win32.RegistryKey = ParentRegistryKey.OpenSubKey(strKeyNameToCopy)
                        RecurseCopyKey(SourceRegistryKey, DestinationRegistryKey)
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            Return True
        End Function

        Private Shared Sub RecurseCopyKey(ByVal SourceRegistryKey As Microsoft.Win32.RegistryKey, ByVal DestinationRegistryKey As Microsoft.Win32.RegistryKey)
            Try
                'Copy Values
                For Each strValueName As String In SourceRegistryKey.GetValueNames()
                    ' Passing the stored value kind keeps the type, so a DWORD stays a DWORD
                    ' instead of being written back as a string.
                    Dim objValue As Object = SourceRegistryKey.GetValue(strValueName)
                    Dim objValueKind As RegistryValueKind = SourceRegistryKey.GetValueKind(strValueName)
                    DestinationRegistryKey.SetValue(strValueName, objValue, objValueKind)
                Next
                'Iterate Subkeys, Creating and Copying
                For Each subKeyName As String In SourceRegistryKey.GetSubKeyNames()
                    Using subSource As Microsoft.Win32.RegistryKey = SourceRegistryKey.OpenSubKey(subKeyName)
                        'Create subkey
                        Using subDestination As Microsoft.Win32.RegistryKey = DestinationRegistryKey.CreateSubKey(subKeyName)
                            ' Recursion depth follows the source tree. CreateSubKey opens a destination
                            ' subkey that already exists, so its contents are merged into.
                            RecurseCopyKey(subSource, subDestination)     ' Recursive Call
                        End Using
                    End Using
                Next
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Teilbaum-Struktur öffnen / erstellen
        ''' </summary>
        ''' <param name="RegistryHive">Hauptstruktur</param>
        ''' <param name="strBasisPath">Ausgangs-Pfad</param>
        ''' <param name="strSubKey">Darf mit "\" beginnen</param>
        ''' <remarks>Teilbaum-Struktur öffnen / erstellen</remarks>
        Public Shared Function OpenCreateSubKey(ByVal RegistryHive As RegistryHive, ByVal strBasisPath As String, ByVal strSubKey As String, ByVal blnWriteable As Boolean, ByVal blnCreateNew As Boolean) As Microsoft.Win32.RegistryKey
            ' Returns Nothing for an unsupported hive, when the key does not exist and
            ' blnCreateNew is False, or when creation fails. A key obtained by creation is
            ' writable regardless of blnWriteable.
            Dim regKey As Microsoft.Win32.RegistryKey

            ' Normalising here lets the shared method accept raw input. For example,
            ' "Software\App" and "\Settings" become "Software\App\Settings".
            If strBasisPath.EndsWith("\") = False Then strBasisPath &= "\"

            If strSubKey.StartsWith("\") Then strSubKey = strSubKey.Substring(1)

            Dim rp As New Microsoft.Win32.RegistryKeyPermissionCheck
            Dim strKeyPath As String = strBasisPath & strSubKey
            Dim regKeyBase As Microsoft.Win32.RegistryKey
            ' No RegistryView is given, so the process's default view applies, unlike GetRegKey32
            ' and GetRegKey64.
            Select Case RegistryHive
                Case RegistryHive.ClassesRoot
                    regKeyBase = Microsoft.Win32.Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    regKeyBase = Microsoft.Win32.Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    regKeyBase = Microsoft.Win32.Registry.CurrentUser
                Case RegistryHive.DynData
                    regKeyBase = Microsoft.Win32.Registry.PerformanceData
                Case RegistryHive.LocalMachine
                    regKeyBase = Microsoft.Win32.Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    regKeyBase = Microsoft.Win32.Registry.PerformanceData
                Case RegistryHive.Users
                    regKeyBase = Microsoft.Win32.Registry.Users
                Case Else
                    Return Nothing
            End Select

            ' Zuerst einmal mit den höchsten Permissions versuchen, falls möglich
            Try
                regKey = regKeyBase.OpenSubKey(strKeyPath, rp)
                If regKey IsNot Nothing Then regKey.Close()
            Catch ex As Exception
            End Try

            ' Jetzt mit blnWriteable versuchen
            regKey = Nothing

            Try
                ' Open failures, such as missing permission, are swallowed and leave regKey
                ' Nothing. A key that exists but cannot be opened therefore falls through to the
                ' create branch when blnCreateNew is True.
                regKey = regKeyBase.OpenSubKey(strKeyPath, blnWriteable)
            Catch
            End Try

            If regKey IsNot Nothing Then
                Return regKey
            End If

            If blnCreateNew = True Then
                Try
                    ' CreateSubKey opens the key if it already exists and creates any missing
                    ' intermediate keys.
                    regKey = regKeyBase.CreateSubKey(strKeyPath)
                Catch ex As Exception
                    Return Nothing
                End Try
            End If

            Return regKey
        End Function
    End Class
End Namespace
