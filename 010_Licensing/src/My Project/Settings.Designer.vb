Namespace My
    ''' <summary>
    ''' The settings of the licensing: TimeServers, the comma-separated time servers DayTime asks
    ''' (port 13), and LicenseServer, the host (and port) the licence file is downloaded from. Both
    ''' name this machine; a host program may set others in its config file (section
    ''' applicationSettings/Licensing.My.MySettings).
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared ReadOnly _default As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return _default
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("127.0.0.1")>
        Public ReadOnly Property TimeServers As String
            Get
                Return CStr(Me("TimeServers"))
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("127.0.0.1:5090")>
        Public ReadOnly Property LicenseServer As String
            Get
                Return CStr(Me("LicenseServer"))
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
