''' <summary>
''' A host program of 010: it hands in its own settings, starts the licence check and opens the
''' licence dialogs one after the other. With /auto each window closes itself after two seconds
''' (for a run without a user, e.g. under Xvfb). The licence file download asks the licence
''' server stand-in (stubs/LicenseServer, port LICENSE_SERVER_PORT, default 5090), which refuses.
''' </summary>
Module Program
    Private Const ProgrammId As Integer = 4711
    Private Const LizenzStrukturVersion As Integer = 1
    Private Const DaysUntilInfo As Integer = 30
    Private Const DaysUntilWarning As Integer = 7

    ''' <summary>The host's licence settings, kept for this run.</summary>
    Private Class HostSettings
        Implements IProtectionSettingsProvider
        Public Property Seriennummer As String = String.Empty Implements IProtectionSettingsProvider.Seriennummer
        Public Property LizenzDbVersion As Double Implements IProtectionSettingsProvider.LizenzDbVersion
        Public Property LizenzUpdateStatus As Protection.ELizenzUpdateStatus Implements IProtectionSettingsProvider.LizenzUpdateStatus
        Public Property AktivierungAC_Code As String = String.Empty Implements IProtectionSettingsProvider.AktivierungAC_Code
        Public Property AktivierungCheck As Integer Implements IProtectionSettingsProvider.AktivierungCheck
        Public Property AktivierungDongleNr As String Implements IProtectionSettingsProvider.AktivierungDongleNr
        Public Property AktivierungKD As Integer Implements IProtectionSettingsProvider.AktivierungKD
        Public Property AktivierungNC_Code As String Implements IProtectionSettingsProvider.AktivierungNC_Code
        Public Property AktivierungNetz As Protection.EUserMode Implements IProtectionSettingsProvider.AktivierungNetz
        Public Property AktivierungProgID As Integer Implements IProtectionSettingsProvider.AktivierungProgID
        Public Property AktivierungVer As Integer Implements IProtectionSettingsProvider.AktivierungVer
        Public Sub Save() Implements IProtectionSettingsProvider.Save
            Console.WriteLine($"Einstellungen gespeichert: Seriennummer '{Seriennummer}', Code '{AktivierungAC_Code}'")
        End Sub
    End Class

    ''' <summary>Shows a dialog and waits until it is closed.</summary>
    Private Sub Open(form As Form)
        Console.WriteLine($"Öffne {form.GetType.Name}: {form.Text}")
        form.ShowDialog()
        form.Dispose()
    End Sub

    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        If args.Contains("/auto") Then
            ' Closes the topmost window (dialog or message) every two seconds.
            Dim closer As New Timer With {.Interval = 2000}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).LastOrDefault?.Close()
            closer.Start()
        End If

        Dim settings As New HostSettings
        Dim lizenzDbPfad As String = My.Computer.FileSystem.CombinePath(Lorvator.IO.SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz")
        Dim status As Protection.ELizenzUpdateStatus = Protection.ELizenzUpdateStatus.NotExecuted

        Dim splash As New Splash(Nothing, DaysUntilInfo, DaysUntilWarning, Color.SteelBlue,
                                 New SplashViewModel.BackgroundProperties With {.BackColor = Color.White},
                                 New SplashViewModel.BackgroundProperties With {.BackColor = Color.WhiteSmoke},
                                 New SplashViewModel.BackgroundProperties With {.BackColor = Color.White},
                                 Nothing, "Beispiel eines Wirtsprogramms", ProgrammId, lizenzDbPfad, LizenzStrukturVersion, settings)
        splash.ShowMe()
        Application.DoEvents()

        ' The licence check as the host starts it. Without a readable licence file (Mono has no
        ' OleDb) it leaves no protection behind; the host then runs on one without a licence
        ' entry, in the demo mode, which grants nothing.
        Dim result = Protection.RestoreProtection(lizenzDbPfad, LizenzStrukturVersion, ProgrammId, splash, status, False, String.Empty, Nothing, False, settings)
        If Protection.w Is Nothing Then
            Protection.w = New Protection(ProgrammId, CInt($"{My.Application.Info.Version.Major}{My.Application.Info.Version.Minor}"), lizenzDbPfad, status, splash, settings)
        End If
        Console.WriteLine($"Lizenzprüfung: {result}, Modus: {Protection.w.ProgrammModusToString}, Lizenz in Ordnung: {Protection.w.LizenzOK}")
        splash.CloseMe()

        Dim port As String = If(Environment.GetEnvironmentVariable("LICENSE_SERVER_PORT"), "5090")
        Dim downloadTo As String = IO.Path.Combine(IO.Path.GetTempPath(), "GLSysUse.liz")
        Open(New LizenzRefreshWindow($"http://127.0.0.1:{port}/download/files/GLSysUse.Liz", False, "127.0.0.1", 1000, downloadTo, downloadTo,
                                     True, False, LizenzRefreshWindow.EExitIf.Never, My.Application.Info.AssemblyName, False, String.Empty))
        Open(New FInfoDialog(Nothing, Nothing, ProgrammId, lizenzDbPfad, LizenzStrukturVersion, DaysUntilInfo, DaysUntilWarning, settings))
        Open(New FProtectionInfo())
        Open(New SerNrAuswahl())
        Open(New FKundendaten With {.Von1 = New TimeSpan(8, 0, 0), .Bis1 = New TimeSpan(12, 0, 0), .Von2 = New TimeSpan(13, 0, 0), .Bis2 = New TimeSpan(17, 0, 0)})
        Protection.ShowActivation(Nothing, Nothing, Protection.ShowProtection.ForceShowing, ProgrammId, lizenzDbPfad, LizenzStrukturVersion, settings, DaysUntilInfo, DaysUntilWarning)
        Console.WriteLine($"Modus nach der Aktivierung: {Protection.w.ProgrammModusToString}")
    End Sub
End Module
