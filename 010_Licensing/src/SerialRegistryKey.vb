''' <summary>
''' Pairs a registry hive and key path with a string value, all set once in the constructor and
''' exposed only through read-only properties, so an instance never changes afterward. Arguments are
''' stored unchecked, and nothing here reads or writes the registry.
''' </summary>
Public Class SerialRegistryKey

    Private ReadOnly _RegistryHive As Microsoft.Win32.RegistryHive
    Public ReadOnly Property RegistryHive() As Microsoft.Win32.RegistryHive
        Get
            Return _RegistryHive
        End Get
    End Property

    Private ReadOnly _RegistryKey As String
    Public ReadOnly Property RegistryKey() As String
        Get
            Return _RegistryKey
        End Get
    End Property

    Private ReadOnly _strValue As String
    Public ReadOnly Property Value() As String
        Get
            Return _strValue
        End Get
    End Property

    Public Sub New(ByVal RegistryHive As Microsoft.Win32.RegistryHive, ByVal RegistryKey As String, ByVal Value As String)

        _RegistryHive = RegistryHive
        _RegistryKey = RegistryKey
        _strValue = Value

    End Sub

End Class
