Imports Datenbanken
Imports WIBUKEYLib
Imports Lorvator.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.ConstrainedExecution
Imports System.Security
Imports System.ComponentModel
Imports System.Management
Imports System.Globalization
Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports Newtonsoft.Json

''' <summary>
''' Klasse zum Auslesen der Lizenzdaten
''' </summary>
Public Class Protection
    ''' <summary>
    ''' Progress of a licence-file refresh. The value lives in the shared field _LizenzUpdateStatus,
    ''' so every instance reads and writes the same status. WaitingForApplicationRestart means a new
    ''' licence file is on disk but has not been loaded into w yet; UpdateLizenzdatenbank picks that
    ''' state up at the next start. Failed is the only negative value, and the update worker tests
    ''' for it before it installs anything.
    ''' </summary>
    Public Enum ELizenzUpdateStatus
        Failed = -1
        NotExecuted = 0
        Executing = 1
        WaitingForApplicationRestart = 2
        ExecutedAndOK = 3
    End Enum

    ''' <summary>
    ''' The current licence instance, shared by the whole program. RestoreProtection,
    ''' TestLizenzdatenbank and InstallNewVersion assign it. Restore and
    ''' ModulUndGrenzenbezeichnungenAuslesen read the licence database through w's connection
    ''' string, so w must point at a constructed instance before either runs. TestLizenzdatenbank
    ''' sets it back to Nothing once its download has finished.
    ''' </summary>
    Public Shared w As Protection
    ''' <summary>The demo licence a host program may set; while it is set, the splash lists only its visible modules and limits.</summary>
    Public Shared DemoLizenz As Protection
    Public Const NoDownloads As Boolean = False
    ''' <summary>
    ''' The firm code of the dongle entries. CheckForBox, GetCalcedBoxes and the simulated dongle
    ''' pass the literal 348, which is this member's value, so a change here must also be made at
    ''' those calls.
    ''' </summary>
    Private Const _intFirmCode As EFirmCodes = EFirmCodes.Lorvator

    ''' <summary>
    ''' Shared backing field of LizenzUpdateStatus. The full constructor writes it, so creating any
    ''' new instance also resets the status that every other instance reports.
    ''' </summary>
    Private Shared _LizenzUpdateStatus As ELizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted
    ''' <summary>
    ''' Lead time in days used by the update worker: a refresh runs once today plus this many days
    ''' passes the user code's expiry. GetPushXml overwrites the default of 14 with the program's
    ''' value from the push document, or with 365 when that document has no entry for the program.
    ''' </summary>
    Private Shared _intTageVorLizenzZwangsupdate As Integer = 14

    ''' <summary>
    ''' Where GetSeriennummer found a valid serial number. Other covers both the settings provider
    ''' and the ini file, and GetSeriennummer writes such a serial back into the registry hive
    ''' chosen by updateInHKLM.
    ''' </summary>
    Public Enum SerialNumberSource
        LocalMachine = 0
        CurrentUser = 1
        Other = 2
        None = 3
    End Enum

    ''' <summary>
    ''' Licence mode decoded from the first digit of a serial number's version segment: 2 is
    ''' Workstation, 5 is LocalCPU, 6 is LocalHardDisk and 8 is Network. The numeric values of this
    ''' enum, not those digits, are what GetSqlCommandAktivierung puts into the Netz filter.
    ''' </summary>
    Public Enum EUserMode
        Undefined = -1
        Workstation = 0
        Network = 1
        LocalCPU = 5
        LocalHardDisk = 6
    End Enum

    ''' <summary>
    ''' Chooses the /EXIT switch that RunLizenzRefresh passes to the refresh program. Values outside
    ''' the four members fall back to /EXIT:ALWAYS.
    ''' </summary>
    Public Enum EExitIf
        Never = 0
        Success = 1
        Failure = 2
        Always = 3
    End Enum

    ''' <summary>
    ''' Outcome of Restore, RestoreProtection and StartProductAssistent. InstallationRunning means
    ''' an external installer was launched and the result does not say whether the licence is valid.
    ''' InstallationFailed makes RestoreProtection return at once.
    ''' </summary>
    Public Enum RestoreResultEnum
        Success = 0
        Failed = 1
        InstallationFailed = 2
        InstallationRunning = 3
    End Enum

    ''' <summary>
    ''' The store that supplied the activation data. Restore sets psLizenceDB as soon as a reader on
    ''' the licence database opens, and psSettings when it falls back to the code held by the
    ''' settings provider or when no box is found.
    ''' </summary>
    Public Enum EProtectionSource
        psNone = 0
        psLizenceDB = 1
        psUserDB = 2
        psSettings = 3
    End Enum

    ''' <summary>
    ''' Detailed result of a code check. The Incorrect values mark a field that is malformed, and
    ''' the Different values mark a field that is well formed but does not match this program,
    ''' customer, mode, version or dongle. CodeExpired is still a passed check:
    ''' CheckAktivierungscode returns True with it.
    ''' </summary>
    Public Enum ECheckState
        OK = 0
        CodeExpired = 1
        NoCode = 2
        NoBox = 3
        NoWibuKeySystem = 4
        IncorrectCode = 5
        IncorrectProgID = 6
        DifferentProgID = 7
        IncorrectClientID = 8
        DifferentClientID = 9
        IncorrectUserMode = 10
        DifferentUserMode = 11
        IncorrectProgVersion = 12
        DifferentProgVersion = 13
        IncorrectBoxKey = 14
        DifferentBoxKey = 15
        IncorrectCreateDate = 16
        IncorrectExpireDate = 17
        IncorrectCheck = 18
        IncorrectCheckSum = 19
        IncorrectSerialNumber = 20
    End Enum

    ''' <summary>
    ''' Values are grouped by thousands: 1xxx are serial-number errors, 2001 means no dongle, 3xxx
    ''' are the stages of activation, 4001 means the licence expired and 9099 means active.
    ''' GetProgrammModusAsString gives the display text, and LizenzOK accepts three of these values.
    ''' </summary>
    Public Enum EProgrammModus
        DemoKeineSeriennummer = 0
        FalscheSeriennummerPrüfnummerOderAufbau = 1001
        FalscheSeriennummerFalschesProdukt = 1002
        FalscheSeriennummerFalscheVersion = 1003
        KeineWibuBox = 2001
        NichtAktiviert = 3001
        NichtAktiviertInnerhalbWartezeit = 3002
        NichtAktiviertAußerhalbWartezeit = 3003
        AktiviertKeinLizenzEintrag = 3099
        LizenzAbgelaufen = 4001
        LizenzNichtAbgelaufen = 9099
        ' The older names the splash still asks for: Demo is the demo without a serial number;
        ' the others head their groups and are never set by the checks.
        Demo = DemoKeineSeriennummer
        Seriennummer = 1000
        Aktivierung = 3000
        Vollversion = 9000
    End Enum

    ''' <summary>
    ''' The digit written at the front of the version segment of serial numbers and user codes.
    ''' UserMode2NetzVersion maps an EUserMode to it. These numbers differ from the EUserMode
    ''' values, for example Network is 1 there but 8 here.
    ''' </summary>
    Public Enum NetzVersionEnum
        Unbekannt = -1
        LokalesDongle = 2
        NetzDongle = 8
        CPUDongle = 5
        HarddiskDongle = 6
    End Enum

    Public Enum EFirmCodes
        Lorvator = 348
    End Enum

    ''' <summary>
    ''' Used by ShowActivation. DontShowOnInfo and DontShowOnInfoAndWarnings both return without
    ''' opening the form when an active licence is close to expiry. ForceShowing is the only value
    ''' that also shows the form for an active licence that is not close to expiry.
    ''' </summary>
    Public Enum ShowProtection
        DontShowOnInfo = 0
        DontShowOnInfoAndWarnings = 1
        ForceShowing = 2
    End Enum

    ''' <summary>
    ''' Stays Undefined until Restore or SetSerialNumber decodes a serial. CheckForBox,
    ''' LookUpConnectedBoxes and the code checks all branch on it, so it must be set before a box
    ''' lookup.
    ''' </summary>
    Dim _UserMode As EUserMode = EUserMode.Undefined
    Dim _WibuKey As Wibukey
    ''' <summary>
    ''' Restore sets this to each box's serial as it loops, so afterwards it holds the serial of the
    ''' box where the loop stopped, or the last box it tried.
    ''' </summary>
    Dim _strSerialText As String = String.Empty
    ''' <summary>
    ''' Raw program mode. The ProgrammModus property reports LizenzNichtAbgelaufen instead whenever
    ''' IsNoCheckLicense holds.
    ''' </summary>
    Private _ProgrammModus As EProgrammModus = EProgrammModus.DemoKeineSeriennummer

    Private _intKundennummer As Integer
    Private ReadOnly _intProgrammVersion As Integer
    Private ReadOnly _intProgrammID As Integer

    Private _strNutzercode As String = String.Empty

    Private _strAktivierungscode As String = String.Empty
    ''' <summary>
    ''' The dongle that user and activation codes are checked against. CheckForBox sets it to the
    ''' first valid box. Restore can take it from its caller or switch to another box that carries a
    ''' valid activation. GetActiveBox reports whether it is set.
    ''' </summary>
    Private _ActiveBox As WibuBox
    Private _strPathToLizenzDB As String
    ''' <summary>
    ''' The LizVer value of the licence database, an OLE Automation date number. RestoreProtection
    ''' and TestForOldCopiedLicenseUpdate compare it with settingsProvider.LizenzDbVersion to spot a
    ''' licence file older than the one recorded.
    ''' </summary>
    Private _dblLizenzDBVersion As Double
    ''' <summary>
    ''' True when the serial's last segment is "007". It decides the 7 or 143 term of the serial
    ''' checksum, the "007"/"143" flag expected in codes, and the Check filter of the activation
    ''' query.
    ''' </summary>
    Private _blnCheck As Boolean

    Private _blnValidAktivierungFound As Boolean

    ''' <summary>
    ''' Dongles found by the last lookup, keyed by WibuBox.Key. LookUpConnectedBoxes replaces the
    ''' whole dictionary for calculated boxes, and Restore replaces it with the one its caller
    ''' passes, so references kept from GetFoundBoxes can go stale.
    ''' </summary>
    Private _FoundBoxes As New Dictionary(Of String, WibuBox)
    Private _intLizenzDBStrukturVersion As Integer
    Private _ProtectionSource As EProtectionSource = EProtectionSource.psNone

    ''' <summary>
    ''' Limits and modules by index. Restore fills indexes 1 to 9 from the activation row, the
    ''' ModuleGrenzen table can add any index, and the modules file only adds indexes not already
    ''' present.
    ''' </summary>
    Private ReadOnly _Grenzen As New Dictionary(Of Integer, Lizenzeintrag)
    Private ReadOnly _Module As New Dictionary(Of Integer, Lizenzeintrag)
    ''' <summary>
    ''' User codes a dongle may carry for this program. Programs 21 and 16000 accept each other's
    ''' code, and 8000 also accepts 5500, because Box.Valid receives the whole array.
    ''' </summary>
    Private _intUserCodes() As Integer

    ''' <summary>
    ''' Offset of the time server's clock from the local clock. The Now property adds it to
    ''' DateTime.Now, and the clock worker recomputes it every minute.
    ''' </summary>
    Private _tsTimespan As TimeSpan
    ''' <summary>
    ''' Volume filter for hard-disk boxes. When it is Nothing or empty, GetCalcedBoxes hashes every
    ''' logical disk instead of only the matching one.
    ''' </summary>
    Private _strVolumeSerialNumber As String
    ''' <summary>
    ''' While _blnSimulateDongle is True, LookUpConnectedBoxes adds only _SimulatedDongle and does
    ''' not ask the driver or compute boxes.
    ''' </summary>
    Private _blnSimulateDongle As Boolean
    Private _SimulatedDongle As WibuBox
    Private _strSimulatedSeriennummer As String

    Private ReadOnly _Splash As Splash
    Private WithEvents _UpdateTimer As New System.Windows.Forms.Timer
    Private WithEvents _ClockTimer As New System.Windows.Forms.Timer
    Private WithEvents _UpdateBackgroundWorker As BackgroundWorker
    ''' <summary>
    ''' Runs the time-server query off the UI thread each time _ClockTimer ticks, and skips a tick
    ''' while the previous query is still running.
    ''' </summary>
    Private WithEvents _ClockBackgroundWorker As New BackgroundWorker
    Private _UpdateBackgroundWorkerToolStripStatusLabel As ToolStripStatusLabel
    Private _UpdateBackgroundWorkerControlWithTextProperty As Control

    Private _settingsProvider As IProtectionSettingsProvider
    Public ReadOnly _allModulesActive As Boolean

    ''' <summary>
    ''' Once True, the update timer no longer starts the background refresh. InstallNewVersion sets
    ''' it after it swaps w for the new instance.
    ''' </summary>
    Private Shared _blnUpdateTimeOnce As Boolean

    ''' <summary>
    ''' Used only by GetElevatedProcessId, which asks for TOKEN_QUERY access and treats failure as
    ''' the sign of an elevated process it cannot inspect.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True)> Public Shared Function OpenProcessToken(
    ByVal processHandle As IntPtr,
    ByVal desiredAccess As Integer,
    <Out> ByRef tokenHandle As SafeTokenHandle) As Boolean
    End Function

    ''' <summary>
    ''' Releases the token handle from SafeTokenHandle.ReleaseHandle. The reliability contract
    ''' allows the call during constrained handle release.
    ''' </summary>
    <DllImport("kernel32.dll")>
    <SuppressUnmanagedCodeSecurity>
    <ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)>
    Public Shared Function CloseHandle(handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' For program 8000 the path ends in "GLDefaultMods.8000" under the common application data
    ''' folder. RestoreProtection reads this JSON file only for no-check licences of programs that
    ''' UseModulesFile accepts.
    ''' </summary>
    Private ReadOnly Property PathToModulesFile(ByVal programmId As Integer) As String
        Get
            Return My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), String.Format("Lorvator\GLDefaultMods.{0}", programmId))
        End Get
    End Property

    ''' <summary>
    ''' Lightweight instance that opens no database and queries no dongle. It presets a found
    ''' activation, the AktiviertKeinLizenzEintrag mode, an ExecutedAndOK update status and
    ''' _allModulesActive.
    ''' </summary>
    Public Sub New(ByVal ProgrammID As Integer, ByVal ProgrammVersion As Integer)
        ' The same program-to-user-code table as the full constructor. Both must change together,
        ' or the two kinds of instance accept different dongle entries.
        Select Case ProgrammID
            Case 21
                _intUserCodes = {ProgrammID, 16000}
            Case 16000
                _intUserCodes = {ProgrammID, 21}
            Case 8000
                _intUserCodes = {ProgrammID, 5500}
            Case Else
                _intUserCodes = {ProgrammID}
        End Select

        _intProgrammID = ProgrammID
        _intProgrammVersion = ProgrammVersion

        ' These presets make LizenzOK True right away. Assigning LizenzUpdateStatus writes the
        ' shared field, so it also changes the status seen by w.
        _blnValidAktivierungFound = True
        LizenzUpdateStatus = ELizenzUpdateStatus.ExecutedAndOK
        _ProgrammModus = EProgrammModus.AktiviertKeinLizenzEintrag
        _allModulesActive = True
    End Sub

    ''' <summary>
    ''' Full setup, in this order: licence database, dongle driver, time-server offset, then the
    ''' clock timer. The serial number is taken from the settings provider. Mode, customer number
    ''' and dongle stay unset until Restore or SetSerialNumber runs.
    ''' </summary>
    Public Sub New(ByVal ProgrammID As Integer,
                   ByVal ProgrammVersion As Integer,
                   ByVal PathToLizenzDB As String,
                   ByRef LizenzUpdateStatus As ELizenzUpdateStatus,
                   ByVal Splash As Splash,
                   ByVal settingsProvider As IProtectionSettingsProvider)
        Dim LizenzDB As Datenbanken.DatenbankOleDb

        Select Case ProgrammID
            Case 21
                _intUserCodes = {ProgrammID, 16000}
            Case 16000
                _intUserCodes = {ProgrammID, 21}
            Case 8000
                _intUserCodes = {ProgrammID, 5500}
            Case Else
                _intUserCodes = {ProgrammID}
        End Select

        _intProgrammID = ProgrammID
        _intProgrammVersion = ProgrammVersion

        _blnValidAktivierungFound = False
        _strPathToLizenzDB = PathToLizenzDB
        _settingsProvider = settingsProvider
        ' Starting value only. RestoreProtection, Restore and SetSerialNumber later overwrite
        ' _Seriennummer with the serial they actually use.
        _Seriennummer = _settingsProvider.Seriennummer

        ' Copies the caller's status into the shared field. Later changes to the shared status do
        ' not flow back to the caller's ByRef variable.
        Me.LizenzUpdateStatus = LizenzUpdateStatus

        _Splash = Splash

        LizenzDB = New Datenbanken.DatenbankOleDb
        ' The InitDatabase result is not checked. GetLizenzDBVersion ignores its own errors, so a
        ' database that cannot be opened gives the default version.
        LizenzDB.InitDatabase(PathToLizenzDB, "Lorvator", "<LizenzDbPasswort>", True, False)

        ' Read once here. LizenzDBVersion and LizenzDBDatum return this cached number for the
        ' whole lifetime of the instance.
        _dblLizenzDBVersion = GetLizenzDBVersion(LizenzDB)

        Try
            ' Takes LizStruckVer from the first row of the Lorvator table. A missing field or a
            ' failing query both leave 0, which RestoreProtection then compares with the structure
            ' version it expects.
            If Not Datenbanken.DatenbankOleDb.GetSingleFieldValueFromTableRow(LizenzDB.DBConnection,
                                                                            "SELECT * FROM Lorvator;",
                                                                            False,
                                                                            "LizStruckVer", _intLizenzDBStrukturVersion) Then
                _intLizenzDBStrukturVersion = 0
            End If
        Catch ex As Exception
            _intLizenzDBStrukturVersion = 0
        End Try

        Try
            ' Creating the driver's COM object throws when no dongle driver is installed. _WibuKey
            ' then stays Nothing, and Restore offers to download the driver in the Workstation and
            ' Network modes.
            Dim w As New Wibukey()
            w.WkBoxSimUsed = False
            _WibuKey = w
        Catch ex As Exception
        End Try

        ' The time-server query blocks the constructor. The splash status text tells the user what
        ' the program is waiting for.
        If _Splash IsNot Nothing Then _Splash.ViewModel.Status = "Abfrage der Zeitserver..."
        ' The server time is converted to local time before the local clock is subtracted. For
        ' example, a server 90 seconds ahead gives an offset of +90 s, and Now returns the local
        ' time plus 90 s.
        _tsTimespan = DayTime.GetTime.ToLocalTime - DateTime.Now
        If _Splash IsNot Nothing Then _Splash.ViewModel.Status = "Abfrage der Zeitserver beendet."

        ' 60000 ms is one minute between offset refreshes. Each tick starts
        ' _ClockBackgroundWorker.
        With _ClockTimer
            .Interval = 60000
            .Enabled = True
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Overwrites the licence database with a saved copy. It marks the update as waiting for a
    ''' restart and resets the recorded database version to 0. Without the reset, a restored file
    ''' whose LizVer is below the recorded version would trip the "older licence file" check in
    ''' RestoreProtection and TestForOldCopiedLicenseUpdate. Any failure, including the copy,
    ''' returns False.
    ''' </summary>
    Shared Function RestoreFromPath(Source As String, Dest As String, settingsProvider As IProtectionSettingsProvider) As Boolean

        Try
            File.Copy(Source, Dest, True)
            settingsProvider.LizenzUpdateStatus = ELizenzUpdateStatus.WaitingForApplicationRestart
            settingsProvider.LizenzDbVersion = 0
            settingsProvider.Save()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ReadOnly Property ProgrammModusToString As String
        Get
            Return GetProgrammModusAsString(_ProgrammModus)
        End Get
    End Property

    ''' <summary>
    ''' Modes not listed, such as the group heads Seriennummer, Aktivierung and Vollversion, give an
    ''' empty string. Demo has the value of DemoKeineSeriennummer and therefore gets that text.
    ''' </summary>
    Friend Shared Function GetProgrammModusAsString(ProgrammModus As EProgrammModus) As String
        Dim result As String = String.Empty
        Select Case ProgrammModus
            Case EProgrammModus.AktiviertKeinLizenzEintrag
                result = "Aktiviert, kein Lizenz Eintrag"
            Case EProgrammModus.DemoKeineSeriennummer
                result = "Demomodus, Keine Seriennummer eingegeben"
            Case EProgrammModus.FalscheSeriennummerFalschesProdukt
                result = "Ungültige Seriennummer für dieses Produkt"
            Case EProgrammModus.FalscheSeriennummerFalscheVersion
                result = "Ungültige Seriennummer für diese Version"
            Case EProgrammModus.FalscheSeriennummerPrüfnummerOderAufbau
                result = "Ungültige Seriennummer"
            Case EProgrammModus.KeineWibuBox
                result = "Kein Dongle gefunden"
            Case EProgrammModus.LizenzAbgelaufen
                result = "Lizenz Abgelaufen"
            Case EProgrammModus.LizenzNichtAbgelaufen
                result = "Aktiviert"
            Case EProgrammModus.NichtAktiviert
                result = "Nicht Aktiviert"
            Case EProgrammModus.NichtAktiviertInnerhalbWartezeit
                result = "Nicht Aktiviert Innerhalb der Wartezeit"
            Case EProgrammModus.NichtAktiviertAußerhalbWartezeit
                result = "Nicht Aktiviert außerhalb der Wartezeit"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Reads and writes the shared _LizenzUpdateStatus, so every instance reports the same value.
    ''' </summary>
    Property LizenzUpdateStatus() As ELizenzUpdateStatus
        Set(ByVal value As ELizenzUpdateStatus)
            _LizenzUpdateStatus = value
        End Set
        Get
            Return _LizenzUpdateStatus
        End Get
    End Property

    Function LizenzUpdateStatusToString() As String
        Return LizenzUpdateStatusToString(LizenzUpdateStatus)
    End Function

    ''' <summary>
    ''' Texts for the status bar and the splash. Any value outside the enum gets the "unknown
    ''' status" text.
    ''' </summary>
    Public Shared Function LizenzUpdateStatusToString(LizenzUpdateStatus As ELizenzUpdateStatus) As String
        Select Case LizenzUpdateStatus
            Case ELizenzUpdateStatus.Failed
                Return "Überprüfung fehlgeschlagen"
            Case ELizenzUpdateStatus.NotExecuted
                Return "Überprüfung noch nicht ausgeführt"
            Case ELizenzUpdateStatus.Executing
                Return "Überprüfung läuft"
            Case ELizenzUpdateStatus.WaitingForApplicationRestart
                Return "Überprüfung OK, warten auf Neustart"
            Case ELizenzUpdateStatus.ExecutedAndOK
                Return "Überprüfung OK"
            Case Else
                Return "Überprüfung: Unbekannter Status"
        End Select
    End Function

    ''' <summary>
    ''' A missing index gives a new default entry that is not stored, so changes made to it are
    ''' lost. For an unknown index Modul passes True as the fourth constructor argument where Grenze
    ''' passes False.
    ''' </summary>
    ReadOnly Property Grenze(ByVal intKey As Integer) As Lizenzeintrag
        Get
            Dim result As Lizenzeintrag = Nothing
            If Not _Grenzen.TryGetValue(intKey, result) Then
                result = New Lizenzeintrag(intKey, "Keine Beschreibung", "Keine Funktion", False, False, 0)
            End If
            Return result
        End Get
    End Property

    ReadOnly Property Modul(ByVal intKey As Integer) As Lizenzeintrag
        Get
            Dim result As Lizenzeintrag = Nothing
            If Not _Module.TryGetValue(intKey, result) Then
                result = New Lizenzeintrag(intKey, "Keine Beschreibung", "Keine Funktion", True, False, 0)
            End If
            Return result
        End Get
    End Property

    ReadOnly Property ProtectionSource() As EProtectionSource
        Get
            Return _ProtectionSource
        End Get
    End Property

    ReadOnly Property ProgrammID() As Integer
        Get
            Return _intProgrammID
        End Get
    End Property

    ReadOnly Property Programmversion() As Integer
        Get
            Return _intProgrammVersion
        End Get
    End Property

    ReadOnly Property Check() As Boolean
        Get
            Return _blnCheck
        End Get
    End Property

    ''' <summary>
    ''' Looks only at the last hyphen segment. "21-100-99265-235-007" gives True and "...-143" gives
    ''' False. The same "007" makes CheckSeriennummer set _blnCheck, and ProgrammModus,
    ''' AktivierungscodeAblauf and ReadModulUndGrenzenWerte all short-circuit on this property.
    ''' </summary>
    ReadOnly Property IsNoCheckLicense As Boolean
        Get
            If String.IsNullOrWhiteSpace(Seriennummer) Then
                Return False
            End If
            Return Seriennummer.Split("-"c).Last = "007"
        End Get
    End Property

    ''' <summary>
    ''' Only program 8000 takes default modules and limits from the JSON file at PathToModulesFile.
    ''' </summary>
    Shared Function UseModulesFile(progId As Integer) As Boolean
        Return progId = 8000
    End Function

    ''' <summary>
    ''' LizVer is stored as an OLE Automation date, so the version number converts straight to a
    ''' date.
    ''' </summary>
    ReadOnly Property LizenzDBDatum() As DateTime
        Get
            Return Date.FromOADate(_dblLizenzDBVersion)
        End Get
    End Property

    ReadOnly Property LizenzDBVersion() As Double
        Get
            Return _dblLizenzDBVersion
        End Get
    End Property

    ''' <summary>
    ''' Built from the path given to the constructor. Restore and
    ''' ModulUndGrenzenbezeichnungenAuslesen read it through the shared w, not through the instance
    ''' they run on.
    ''' </summary>
    Protected Friend ReadOnly Property LizenzDBConnectionString() As String
        Get
            Return String.Format("Provider=Microsoft.Jet.OLEDB.4.0; Data Source={0};Jet OLEDB:Database Password={1};Mode=Read|Share Exclusive", _strPathToLizenzDB, "<LizenzDbPasswort>")
        End Get
    End Property

    ''' <summary>
    ''' Hands out _ActiveBox through the ByRef argument. The return value tells callers whether a
    ''' box is set before they use its SerialNumber.
    ''' </summary>
    Function GetActiveBox(ByRef Box As WibuBox) As Boolean
        Box = _ActiveBox
        Return Box IsNot Nothing
    End Function

    Friend Function GetFoundBoxes() As Dictionary(Of String, WibuBox)
        Return _FoundBoxes
    End Function

    ReadOnly Property UserCodes() As Integer()
        Get
            Return _intUserCodes
        End Get
    End Property

    ReadOnly Property UserMode() As EUserMode
        Get
            Return _UserMode
        End Get
    End Property

    ''' <summary>
    ''' Only the physical-dongle modes need the driver. The CPU and hard-disk modes use boxes
    ''' computed from hardware data.
    ''' </summary>
    ReadOnly Property WibuNeeded() As Boolean
        Get
            Return (UserMode = EUserMode.Network) OrElse (UserMode = EUserMode.Workstation)
        End Get
    End Property

    ''' <summary>
    ''' Fills _FoundBoxes for the current mode and makes the first box that carries this program's
    ''' firm code and one of UserCodes the active box. It shows an error box and returns False when
    ''' no box is valid or the mode is undefined, so callers must have decoded a serial first.
    ''' </summary>
    Function CheckForBox() As Boolean
        Select Case UserMode
            Case EUserMode.Workstation 'lokaler Dongle
                LookUpConnectedBoxes(WibuBox.EMoveType.wkSbMvLocal)
                For Each Box As WibuBox In _FoundBoxes.Values
                    If Box.Valid(348, UserCodes, WibuBox.EMoveType.wkSbMvLocal) Then
                        _ActiveBox = Box
                        Return True
                    End If
                Next

            Case EUserMode.Network 'Netzwerkdongle
                ' A network licence first looks for a locally attached dongle.
                LookUpConnectedBoxes(WibuBox.EMoveType.wkSbMvLocal)
                For Each Box As WibuBox In _FoundBoxes.Values
                    If Box.Valid(348, UserCodes, WibuBox.EMoveType.wkSbMvLocal) Then
                        _ActiveBox = Box
                        Return True
                    End If
                Next
                ' Then it searches every subsystem, including network servers. blnClear False
                ' keeps the local boxes, so the second loop checks them again together with the
                ' remote ones.
                LookUpConnectedBoxes(WibuBox.EMoveType.wkSbMvAll, False)
                For Each Box As WibuBox In _FoundBoxes.Values
                    If Box.Valid(348, UserCodes, WibuBox.EMoveType.wkSbMvAll) Then
                        _ActiveBox = Box
                        Return True
                    End If
                Next

            ' wkSbMvNone makes LookUpConnectedBoxes compute boxes from processor IDs or disk
            ' serials instead of asking the driver.
            Case EUserMode.LocalCPU
                LookUpConnectedBoxes(WibuBox.EMoveType.wkSbMvNone)
                For Each Box As WibuBox In _FoundBoxes.Values
                    If Box.Valid(348, UserCodes, WibuBox.EMoveType.wkSbMvNone) Then
                        _ActiveBox = Box
                        Return True
                    End If
                Next

            Case EUserMode.LocalHardDisk
                LookUpConnectedBoxes(WibuBox.EMoveType.wkSbMvNone)
                For Each Box As WibuBox In _FoundBoxes.Values
                    If Box.Valid(348, UserCodes, WibuBox.EMoveType.wkSbMvNone) Then
                        _ActiveBox = Box
                        Return True
                    End If
                Next

            Case Else
                MessageBox.Show(String.Format("Undefinierter UserMode {0}", CInt(UserMode)), My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

        End Select

        ' Reached when the search for a known mode found no valid box.
        MessageBox.Show("Keine gültige WibuBox gefunden!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    ReadOnly Property SerialText() As String
        Get
            Return _strSerialText
        End Get
    End Property

    ''' <summary>
    ''' Returns the process ID only when OpenProcessToken fails, which SetSeriennummer takes as the
    ''' sign of the elevated helper process that a normal user cannot open. It returns -1 when the
    ''' token opens. On Error Resume Next skips failing statements, so a Handle that cannot be read
    ''' leaves a zero handle, the token call then fails and the ID is returned.
    ''' </summary>
    Public Shared Function GetElevatedProcessId(ByVal runningProcess As Process) As Integer
        On Error Resume Next
        Dim result As Integer = -1

        Dim hParentProcess As IntPtr = runningProcess.Handle

        ' TOKEN_QUERY is the Windows access right &H8, the least access needed to open a process
        ' token.
        Dim TOKEN_QUERY As Integer = &H8
        Dim fRet As Boolean = False
        Dim htok As SafeTokenHandle = Nothing
        fRet = OpenProcessToken(hParentProcess, TOKEN_QUERY, htok)

        If (fRet = False) Then
            result = runningProcess.Id
        End If

        Return result
    End Function

    ''' <summary>
    ''' HKLM comes first and HKCU second. GetSeriennummer tries them in this order, and
    ''' SetSeriennummer picks its entry by hive. For a product MyApp at version 3.5 the subkey ends
    ''' in "MyApp 3.5" and the value name is "Seriennummer".
    ''' </summary>
    Public Shared Function GetPossibleRegistryKeys(info As ApplicationServices.AssemblyInfo) As List(Of SerialRegistryKey)
        Dim result As New List(Of SerialRegistryKey)
        Dim subKey As String = $"Software\Lorvator\{info.ProductName} {info.Version.Major}.{info.Version.Minor}"

        result.Add(New SerialRegistryKey(RegistryHive.LocalMachine, subKey, "Seriennummer"))
        result.Add(New SerialRegistryKey(RegistryHive.CurrentUser, subKey, "Seriennummer"))

        Return result
    End Function


    ''' <summary>
    ''' The public form never resets. An empty serial throws in the private overload.
    ''' </summary>
    Public Shared Function SetSeriennummer(info As ApplicationServices.AssemblyInfo, serialNumber As String, serialNumberSource As SerialNumberSource, settingsProvider As IProtectionSettingsProvider) As Boolean
        Return SetSeriennummer(info, serialNumber, False, serialNumberSource, settingsProvider)
    End Function

    ''' <summary>
    ''' Stores the serial in HKCU directly, or in HKLM through an elevated helper, then reads the
    ''' value back to confirm. A reset passes an empty string, which is allowed only when
    ''' resetSerialNumber is True.
    ''' </summary>
    Private Shared Function SetSeriennummer(info As ApplicationServices.AssemblyInfo, serialNumber As String, resetSerialNumber As Boolean, serialNumberSource As SerialNumberSource, settingsProvider As IProtectionSettingsProvider) As Boolean
        If String.IsNullOrEmpty(serialNumber) AndAlso Not resetSerialNumber Then
            Throw New Exception("Es wurde versucht eine leere Seriennummer zu speichern.")
        End If

        Dim hive As RegistryHive

        Select Case serialNumberSource
            Case SerialNumberSource.LocalMachine
                hive = RegistryHive.LocalMachine
            Case Else
                hive = RegistryHive.CurrentUser
        End Select

        ' A LocalMachine source selects HKLM, and every other source, including Other and None,
        ' selects HKCU.
        Dim prt = GetPossibleRegistryKeys(info).Where(Function(p) p.RegistryHive = hive).First

        If prt Is Nothing Then
            Return True
        End If

        Dim serialChecked As Boolean = False

        ' Reads the current value without write access first. When it already equals the new
        ' serial, nothing is written and the settings provider is not touched.
        Using registryKey As Microsoft.Win32.RegistryKey = RegistryTools.RegistryKey.OpenCreateSubKey(prt.RegistryHive, prt.RegistryKey, String.Empty, False, False)
            serialChecked = serialNumber = registryKey?.GetValue(prt.Value, String.Empty)?.ToString
        End Using

        If serialChecked Then
            Return True
        ElseIf hive = RegistryHive.CurrentUser Then
            ' HKCU needs no elevation. The value is written, read back to confirm, and mirrored
            ' into the settings provider.
            Using registryKey As Microsoft.Win32.RegistryKey = RegistryTools.RegistryKey.OpenCreateSubKey(prt.RegistryHive, prt.RegistryKey, String.Empty, True, True)
                registryKey?.SetValue(prt.Value, serialNumber)
                serialChecked = serialNumber = registryKey?.GetValue(prt.Value, String.Empty)?.ToString
                settingsProvider.Seriennummer = serialNumber
                settingsProvider.Save()
                Return serialChecked
            End Using
        Else
            ' Writing HKLM needs administrator rights, so the helper executable is started with
            ' the "runas" verb and receives key path, value name and serial as quoted arguments.
            Dim psi As ProcessStartInfo = New ProcessStartInfo()
            psi.UseShellExecute = True
            psi.WorkingDirectory = info.DirectoryPath
            psi.FileName = "SetSerialInHKLM.exe"
            psi.Verb = "runas"
            psi.WindowStyle = ProcessWindowStyle.Hidden
            ' Joining with quote-space-quote and wrapping the result in quotes gives, for example,
            ' "subkey" "Seriennummer" "21-100-99265-235-143". Quotes inside the serial are escaped
            ' as \".
            psi.Arguments = """" & String.Join($"{Chr(34)} {Chr(34)}", New String() {prt.RegistryKey, prt.Value, If(serialNumber, String.Empty).Replace("""", "\""")}) & """"

            Dim FileName As String = Path.Combine(psi.WorkingDirectory, psi.FileName)

            ' The helper must sit in the application folder. A missing helper throws instead of
            ' returning False.
            If Not File.Exists(FileName) Then
                Throw New FileNotFoundException($"Datei {FileName} wurde nicht gefunden!")
            End If

            Try
                Process.Start(psi)

                ' Process.Start with shell execute and runas gives no process object to wait on.
                ' The task therefore waits 1.5 s and then looks for a process named like the
                ' helper whose token cannot be opened, which GetElevatedProcessId treats as the
                ' elevated copy.
                Dim getPid As Task(Of Integer) = Task.Factory.StartNew(Function()
                                                                           Threading.Thread.Sleep(1500)

                                                                           For Each proc In Process.GetProcesses()
                                                                               If proc.ProcessName.StartsWith("SetSerialInHKLM") AndAlso GetElevatedProcessId(proc) <> -1 Then
                                                                                   Return proc.Id
                                                                               End If
                                                                           Next
                                                                           Return -1

                                                                       End Function)

                ' Blocks the caller until the search ends. -1 means no matching process was found,
                ' for example when the helper had already exited.
                Task.WaitAll(getPid)

                Dim pid As Integer = If(getPid.IsCompleted, getPid.Result, -1)

                ' Waiting for the helper to exit makes sure its registry write is finished before
                ' the value is read back.
                If pid <> -1 Then
                    Try
                        Process.GetProcessById(pid)?.WaitForExit()
                    Catch ex As ArgumentException
                        ' The process specified by the processId parameter is not running. The identifier might be expired.
                    End Try
                End If

                Try
                    ' The read-back decides the result. The settings provider stores the serial
                    ' even when the comparison fails.
                    Using registryKey As Microsoft.Win32.RegistryKey = RegistryTools.RegistryKey.OpenCreateSubKey(prt.RegistryHive, prt.RegistryKey, String.Empty, False, False)
                        serialChecked = (serialNumber = registryKey?.GetValue(prt.Value, String.Empty)?.ToString)
                    End Using

                    settingsProvider.Seriennummer = serialNumber
                    settingsProvider.Save()

                    Return serialChecked

                Catch ex As Exception
                    MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Return False
                End Try

            Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
                ' Native error 1223 is raised when the user declines the elevation prompt.
                MessageBox.Show("Abbruch durch den Benutzer!", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Return False
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reads LizVer from the first row of the Lorvator table. On Error Resume Next keeps the
    ''' default, Date.MinValue.ToOADate (which converts to 0), when the connection or the field is
    ''' missing.
    ''' </summary>
    Private Shared Function GetLizenzDBVersion(LizenzDB As DatenbankOleDb) As Double
        On Error Resume Next
        Dim value As Double = Date.MinValue.ToOADate

        DatenbankOleDb.GetSingleFieldValueFromTableRow(LizenzDB.DBConnection,
                                                   "SELECT * FROM Lorvator;",
                                                   False,
                                                   "LizVer", value)

        Return value
    End Function

    ''' <summary>
    ''' Local time corrected by the time-server offset. The user-code grace period checks in
    ''' SetSerialNumber and the update worker use it. The activation-code expiry check uses the
    ''' machine's own Date.Now.
    ''' </summary>
    ReadOnly Property Now() As Date
        Get
            Return DateTime.Now + _tsTimespan
        End Get
    End Property

    ''' <summary>
    ''' True only when the serial passes CheckSeriennummer for this program, the mode needs a
    ''' physical dongle and the driver's COM object can be created. It does not look for a box
    ''' itself. A COMException means no driver and gives False silently, and any other error is
    ''' shown first.
    ''' </summary>
    Function IsWibuKeyPresent(serialNumber As String) As Boolean
        Dim result As Boolean

        Try
            If Not String.IsNullOrWhiteSpace(serialNumber) Then
                If CheckSeriennummer(serialNumber) Then
                    If (UserMode = EUserMode.Network) OrElse (UserMode = EUserMode.Workstation) Then

                        Dim w As New Wibukey()
                        result = w IsNot Nothing

                    Else
                        result = False
                    End If
                Else
                    result = False
                End If
            Else
                result = False
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            result = False
        Catch ex As Exception
            MessageBox.Show(New Exception("Fehler in WibuKeyPresent.", ex).ToString)
            result = False
        End Try

        Return result
    End Function

    ReadOnly Property WibuKeyPresent As Boolean
        Get
            Return IsWibuKeyPresent(Seriennummer)
        End Get
    End Property

    ReadOnly Property LizenzDBStrukturVersion() As Integer
        Get
            Return _intLizenzDBStrukturVersion
        End Get
    End Property

    Property Nutzercode() As String
        Get
            Return _strNutzercode
        End Get
        Private Set(ByVal Value As String)
            _strNutzercode = Value
        End Set
    End Property

    Property Aktivierungscode() As String
        Get
            Return _strAktivierungscode
        End Get
        Private Set(ByVal Value As String)
            _strAktivierungscode = Value
        End Set
    End Property

    ''' <summary>
    ''' Validates a serial of the form ProgID-customer-checksum-version-flag and returns the
    ''' customer number and user mode through the ByRef arguments. ShowMessage shows the reason for
    ''' a rejection. As a side effect it sets _blnCheck from the flag segment. Example: program 21
    ''' at version 35 accepts "21-100-99265-235-143", with customer 100 and Workstation mode.
    ''' </summary>
    Private Function CheckSeriennummer(ByVal Seriennummer As String,
                                       ByVal ShowMessage As Boolean,
                                       ByRef Kundennummer As Integer,
                                       ByRef UserMode As EUserMode) As Boolean
        Dim splitted() As String
        Dim MultipVersion As Double, MultipUserMode As Double, temp As Integer, Kndnr As Double

        Kundennummer = 0

        If String.IsNullOrWhiteSpace(Seriennummer) Then Return False

        ' The limit of 5 keeps further hyphens in the last segment, so "21-100-99265-235-143-x"
        ' fails the flag test instead of being cut short.
        splitted = Seriennummer.Split({"-"c}, 5)

        If splitted.Length < 5 Then
            If ShowMessage Then MessageBox.Show("Der Aufbau der Seriennummer ist nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If

        If Not IsNumeric(splitted(0)) Then Return False
        If CInt(splitted(0)) <> _intProgrammID Then
            If ShowMessage Then MessageBox.Show("Diese Seriennummer ist nicht für dieses Produkt!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        If Not IsNumeric(splitted(1)) Then
            If ShowMessage Then MessageBox.Show("Die Seriennummer ist nach dem ersten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        Else
            Kndnr = CInt(splitted(1))
        End If

        If Not IsNumeric(splitted(3)) Then Return False
        ' Only the first digit of the version segment selects the mode. The remaining digits must
        ' equal the program version.
        temp = CInt(splitted(3).Substring(0, 1))

        Select Case temp 'Netzwerkversion feststellen ist der erste Buchstabe
            Case 2  'Workstation Einzelplatz
                UserMode = EUserMode.Workstation
                MultipVersion = 2
                MultipUserMode = 0
            Case 5  'CPU-Dongle, Server
                UserMode = EUserMode.LocalCPU
                MultipVersion = 5
                MultipUserMode = 0
            Case 6 'Harddisk-Dongle, Server
                UserMode = EUserMode.LocalHardDisk
                MultipVersion = 6
                MultipUserMode = 0
            Case 8  'Network-Dongle, Client
                UserMode = EUserMode.Network
                MultipVersion = 8
                MultipUserMode = 9
            Case Else 'keine Gültige Nutzerversion
                UserMode = EUserMode.Undefined
                MultipVersion = 0
                MultipUserMode = 0
        End Select

        ' Turns the mode digit into its place value. For the segment "235", StrDup gives "00", the
        ' factor is 100, MultipVersion becomes 200, and 235 - 200 = 35 must equal
        ' _intProgrammVersion.
        MultipVersion *= CInt($"1{StrDup(splitted(3).Length - 1, "0")}")

        If _intProgrammVersion <> CInt(splitted(3)) - MultipVersion Then

            If ShowMessage Then MessageBox.Show("Diese Seriennummer ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False

        End If

        ' "143" and "007" are the only accepted flags. The flag also feeds the checksum below
        ' through _blnCheck.
        If splitted(4) = "143" Then
            _blnCheck = False
        ElseIf splitted(4) = "007" Then
            _blnCheck = True
        Else
            If ShowMessage Then MessageBox.Show("Die Seriennummer ist nach dem vierten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        If Not IsNumeric(splitted(2)) Then Return False

        ' Recomputes the checksum segment. For program 21, customer 100, version 35, mode digit 2
        ' and flag 143: (21+3+0)*(100-17+35)*35 + 143+2 = 24*118*35 + 145 = 99265. A Network
        ' serial adds 9 in the first bracket.
        If (_intProgrammID + 3 + MultipUserMode) * (Kndnr - 17 + _intProgrammVersion) * _intProgrammVersion + If(_blnCheck, 7 + temp, 143 + temp) <> CDbl(splitted(2)) Then
            If ShowMessage Then MessageBox.Show("Die Seriennummer ist nach dem zweiten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Kundennummer = CInt(Kndnr)
        Return True
    End Function

    ''' <summary>
    ''' Passes the current _blnCheck, not the flag of the serial being checked. That flag therefore
    ''' has to be set before this overload can accept a serial whose flag differs from the previous
    ''' one.
    ''' </summary>
    Private Function CheckSeriennummer(ByVal Seriennummer As String) As Boolean
        Return CheckSeriennummer(Seriennummer, _intProgrammID, _intProgrammVersion, _blnCheck)
    End Function

    ''' <summary>
    ''' Same rules as the instance check, but with no messages, no outputs and no side effects. The
    ''' checksum uses the blnCheck argument, and the flag segment only has to be "143" or "007", so
    ''' callers derive blnCheck from the serial's ending.
    ''' </summary>
    Shared Function CheckSeriennummer(strSeriennummer As String,
                                      intProgrammID As Integer,
                                      intProgrammVersion As Integer,
                                      blnCheck As Boolean) As Boolean
        Dim splitted() As String
        Dim MultipVersion As Double, MultipUserMode As Double, temp As Integer, Kundennummer As Double

        splitted = strSeriennummer.Split({"-"c}, 5)

        If splitted.Length < 5 Then Return False

        If Not IsNumeric(splitted(0)) Then Return False
        If CInt(splitted(0)) <> intProgrammID Then Return False

        If Not IsNumeric(splitted(1)) Then
            Return False
        Else
            Kundennummer = CInt(splitted(1))
        End If

        If Not IsNumeric(splitted(3)) Then Return False
        temp = CInt(splitted(3).Substring(0, 1))

        Select Case temp 'Netzwerkversion feststellen ist der erste Buchstabe
            Case 2  'Workstation Einzelplatz
                MultipVersion = 2
                MultipUserMode = 0
            Case 5  'CPU-Dongle, Server
                MultipVersion = 5
                MultipUserMode = 0
            Case 6 'Harddisk-Dongle, Server
                MultipVersion = 6
                MultipUserMode = 0
            Case 8  'Network-Dongle, Client
                MultipVersion = 8
                MultipUserMode = 9
            Case Else 'keine Gültige Nutzerversion
                Return False
        End Select

        MultipVersion *= CInt("1" & StrDup(splitted(3).Length - 1, "0"))

        If intProgrammVersion <> CInt(splitted(3)) - MultipVersion Then Return False

        ' Both Case branches are empty: they only let valid flags through to the checksum test.
        Select Case True
            Case splitted(4) = "143"
            Case splitted(4) = "007"
            Case Else
                Return False
        End Select

        If Not IsNumeric(splitted(2)) Then Return False
        If (intProgrammID + 3 + MultipUserMode) * (Kundennummer - 17 + intProgrammVersion) * intProgrammVersion + CInt(IIf(blnCheck, 7 + temp, 143 + temp)) <> CDbl(splitted(2)) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Inverse of CheckSeriennummer. Program 21, customer 100, LokalesDongle (2), version 35 and
    ''' CheckFlag False give "21-100-99265-235-143". An unknown NetzVersion throws.
    ''' </summary>
    Friend Shared Function CreateSeriennummer(ProgID As Integer,
                                              KdNr As Integer,
                                              NetzVersion As NetzVersionEnum,
                                              ProgVer As Integer,
                                              CheckFlag As Boolean) As String
        Dim KeyChipMulti As Integer = 0
        Dim temp As Double

        Select Case NetzVersion
            Case NetzVersionEnum.NetzDongle
                KeyChipMulti = 9
            Case NetzVersionEnum.LokalesDongle, NetzVersionEnum.CPUDongle, NetzVersionEnum.HarddiskDongle
                'use default
            Case Else
                Throw New ArgumentOutOfRangeException($"NetzVersion {CInt(NetzVersion)} unbekannt.")
        End Select

        ' Program 21 at version 10 gets a checksum made only of the first two factors, without the
        ' version factor and the flag term.
        If ProgID = 21 And ProgVer = 10 Then
            temp = CDbl(ProgID + 3 + KeyChipMulti) * CDbl(KdNr - 17)
        Else
            temp = CDbl(ProgID + 3 + KeyChipMulti) * CDbl(KdNr - 17 + ProgVer) * ProgVer + If(CheckFlag, 7, 143) + CInt(NetzVersion)
        End If

        ' {5:000} pads the flag to three digits, so 7 becomes "007" and 143 stays "143". The
        ' NetzVersion digit and the version are written next to each other, as in "235".
        Return String.Format("{0}-{1}-{2}-{3}{4}-{5:000}", ProgID, KdNr, temp, CInt(NetzVersion), ProgVer, If(CheckFlag, 7, 143))
    End Function

    ''' <summary>
    ''' Splits the box serial into its high and low parts as strings and builds the user code for
    ''' that box.
    ''' </summary>
    Friend Shared Function CreateNutzercode(ProgID As Integer,
                                            Kundennummer As Integer,
                                            UserMode As EUserMode,
                                            ProgVer As Integer,
                                            Box As WibuBox,
                                            NCErstellt As DateTime,
                                            NCAblauf As DateTime,
                                            Check As Boolean) As String
        Return CreateNutzercode(ProgID, Kundennummer, UserMode, ProgVer, Box.SerialHigh.ToString, Box.SerialLow.ToString, NCErstellt, NCAblauf,
                                Check)
    End Function

    ''' <summary>
    ''' Builds "NC-ProgID-customer-checksum-(mode digit, version, serial high)-serial
    ''' low-created-expiry-flag". The dates are day counts from two fixed base dates, one for
    ''' creation and one for expiry. The checksum adds the numeric fields plus the digit sum of the
    ''' serial low part.
    ''' </summary>
    Friend Shared Function CreateNutzercode(ProgID As Integer,
                                            Kundennummer As Integer,
                                            UserMode As EUserMode,
                                            ProgVer As Integer,
                                            BoxSerialHigh As String,
                                            BoxSerialLow As String,
                                            NCErstellt As DateTime,
                                            NCAblauf As DateTime,
                                            Check As Boolean) As String
        Dim temp(8) As String
        temp(0) = "NC"
        temp(1) = ProgID.ToString
        temp(2) = Kundennummer.ToString
        ' For Workstation (2), version 35 and serial high 12 this field is "23512".
        ' CheckNutzercode later reads the mode from the first digit and the version from the next
        ' digits.
        temp(4) = $"{CInt(UserMode2NetzVersion(UserMode))}{ProgVer}{BoxSerialHigh}"
        temp(5) = BoxSerialLow
        temp(6) = GetNutzercodeDatum(NCErstellt, True).ToString
        temp(7) = GetNutzercodeDatum(NCAblauf, False).ToString
        temp(8) = If(Check, "007", "143")
        Dim help As Double = 0
        ' Digit sum of the low serial part: "3456" gives 3+4+5+6 = 18.
        For i = 0 To BoxSerialLow.Length - 1
            help += CInt(Mid(BoxSerialLow, i + 1, 1))
        Next

        ' Checksum example: 21 + 100 + 23512 + 18 + 8000 (created) + 3000 (expiry) + 143 (flag) =
        ' 34794. This sum goes into field 3 and must be reproduced exactly by CheckNutzercode.
        Dim result As Double = CInt(temp(1))
        result += CInt(temp(2))
        result += CInt(temp(4))
        result += help
        result += CInt(temp(6))
        result += CInt(temp(7))
        result += CInt(temp(8))

        result = Math.Truncate(result)
        temp(3) = CInt(result).ToString

        Return String.Join("-", temp)
    End Function

    ''' <summary>
    ''' Workstation becomes 2, Network 8, LocalCPU 5 and LocalHardDisk 6. Any other mode gives
    ''' Unbekannt.
    ''' </summary>
    Friend Shared Function UserMode2NetzVersion(UserMode As EUserMode) As NetzVersionEnum
        Select Case UserMode
            Case EUserMode.Workstation
                Return NetzVersionEnum.LokalesDongle
            Case EUserMode.Network
                Return NetzVersionEnum.NetzDongle
            Case EUserMode.LocalCPU
                Return NetzVersionEnum.CPUDongle
            Case EUserMode.LocalHardDisk
                Return NetzVersionEnum.HarddiskDongle
            Case Else
                Return NetzVersionEnum.Unbekannt
        End Select
    End Function

    ''' <summary>
    ''' Checks a user code against the active box and this instance's program, customer, mode,
    ''' version and check flag. Without an active box it fails without looking at the code.
    ''' </summary>
    Private Function CheckNutzercode(ByVal Nutzercode As String, ByVal Show As Boolean, IgnoreBoxSerial As Boolean) As Boolean
        Dim ActBox As WibuBox = Nothing

        If Not GetActiveBox(ActBox) Then
            If Show Then MessageBox.Show("Das Dongle wurde nicht gefunden!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        Else
            Return CheckNutzercode(Nutzercode,
                                   Show,
                                   IgnoreBoxSerial,
                                   _intProgrammID,
                                   _intKundennummer,
                                   _UserMode,
                                   _intProgrammVersion,
                                   ActBox.SerialNumber,
                                   _blnCheck)
        End If
    End Function

    ''' <summary>
    ''' Validates each field of a user code in turn: prefix, program, customer, mode, version, box
    ''' serial, both dates, flag and checksum. Show displays the reason for most rejections.
    ''' IgnoreBoxSerial skips the test that the code belongs to the attached dongle.
    ''' </summary>
    Friend Shared Function CheckNutzercode(Nutzercode As String,
                                           Show As Boolean,
                                           IgnoreBoxSerial As Boolean,
                                           ProgrammID As Integer,
                                           Kundennummer As Integer,
                                           UserMode As EUserMode,
                                           ProgrammVersion As Integer,
                                           BoxSerialNumber As String,
                                           Check As Boolean) As Boolean
        Dim NC_User As EUserMode
        Dim splitted() As String

        If Nutzercode = String.Empty Then Return False
        ' Limit 9 keeps extra hyphens in the flag field, where they then fail the flag test.
        splitted = Nutzercode.Split({"-"c}, 9)

        If splitted.Length < 9 Then
            If Show Then MessageBox.Show("Der Aufbau des Nutzercodes ist nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If

        If splitted(0).ToUpper <> "NC" Then
            If Show Then MessageBox.Show("Dies ist kein Nutzercode!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        If Not IsNumeric(splitted(1)) Then Return False
        If CInt(splitted(1)) <> ProgrammID Then
            If Show Then MessageBox.Show("Dieser Nutzercode ist nicht für dieses Produkt!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        If Not IsNumeric(splitted(2)) Then
            If Show Then MessageBox.Show("Der Nutzercode ist nach dem zweiten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        ElseIf CInt(CDbl(splitted(2))) <> Kundennummer Then
            If Show Then MessageBox.Show("Der Nutzercode ist nach dem zweiten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If

        If Not IsNumeric(splitted(4)) Then Return False
        ' At least four characters are needed: the mode digit, version digits and at least part of
        ' the serial high.
        If splitted(4).Length < 4 Or Not IsNumeric(splitted(4)) Then Return False

        Select Case CInt(splitted(4).Substring(0, 1))
            Case 2  'Workstation Einzelplatz
                NC_User = EUserMode.Workstation
            Case 5  'CPU-Dongle, Server
                NC_User = EUserMode.LocalCPU
            Case 6 'Harddisk-Dongle, Server
                NC_User = EUserMode.LocalHardDisk
            Case 8  'Network-Dongle, Client
                NC_User = EUserMode.Network
            Case Else 'keine Gültige Nutzerversion
                NC_User = EUserMode.Undefined
                If Show Then MessageBox.Show("Dieser Nutzercode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
                Return False
        End Select

        ' The user code's mode must equal the licence mode exactly. CheckAktivierungscode
        ' additionally lets a Network licence accept any mode.
        If UserMode <> NC_User Then
            Return False
        End If

        ' Reads as many digits after the mode digit as the version has. For version 35 and field
        ' "23512" that is "35".
        If ProgrammVersion <> CInt(splitted(4).Substring(1, ProgrammVersion.ToString.Length)) Then
            If Show Then MessageBox.Show("Dieser Nutzercode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If

        If Not IsNumeric(splitted(5)) Then
            If Show Then MessageBox.Show("Dieser Nutzercode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If

        If Not IgnoreBoxSerial AndAlso String.IsNullOrEmpty(BoxSerialNumber) Then
            If Show Then MessageBox.Show("Das Dongle wurde nicht gefunden!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' The box serial without hyphens must equal the rest of field 4 plus field 5. Box
        ' "12-3456" gives "123456", which matches "12" & "3456".
        If Not IgnoreBoxSerial AndAlso BoxSerialNumber.Replace("-", String.Empty) <> splitted(4).Substring(1 + ProgrammVersion.ToString.Length) & splitted(5) Then
            If Show Then MessageBox.Show("Falsches Dongle aufgesteckt!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            If Not IgnoreBoxSerial Then
                Return False
            End If
        End If

        If Not IsNumeric(splitted(6)) Then
            If Show Then MessageBox.Show("Dieser Nutzercode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If
        ' Field 6 is a day count added to the creation base date, rounded to a whole day. The
        ' value is only parsed here and not compared with anything.
        Dim NCErstellt As DateTime = Date.FromOADate(CInt(CDbl(splitted(6)) + New Date(2000, 8, 23, 0, 0, 0).ToOADate))

        If Not IsNumeric(splitted(7)) Then
            If Show Then MessageBox.Show("Dieser Nutzercode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If
        Dim NCAblauf As DateTime = Date.FromOADate(CInt(CDbl(splitted(7)) + New Date(2004, 6, 20, 0, 0, 0).ToOADate))

        ' Any flag other than "143" or "007" rejects the code.
        Select Case True
            Case splitted(8) = "143"
                Check = False
            Case splitted(8) = "007"
                Check = True
            Case Else
                If Show Then MessageBox.Show("Der Nutzercode ist nach dem achten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
                Return False
        End Select

        If Not IsNumeric(splitted(3)) Then Return False
        ' The same digit-sum checksum as in CreateNutzercode. Unlike the activation code, this
        ' total is compared without truncation and without an added constant.
        Dim help As Double = 0
        For i = 0 To splitted(5).Length - 1
            help += CInt(Mid(splitted(5), i + 1, 1))
        Next

        Dim result As Double = CInt(splitted(1))
        result += CInt(splitted(2))
        result += CInt(splitted(4))
        result += help
        result += CInt(splitted(6))
        result += CInt(splitted(7))
        result += CInt(splitted(8))

        If result <> CDbl(splitted(3)) Then
            If Show Then MessageBox.Show("Der Nutzercode ist nach dem dritten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks an activation code against the active box and this instance's customer, mode, version
    ''' and check flag. A missing box gives False with NoBox. Abgelaufen and CheckState carry the
    ''' details back.
    ''' </summary>
    Friend Function CheckAktivierungscode(ByVal Aktivierungscode As String,
                                          ByVal Show As Boolean,
                                          IgnoreBoxSerial As Boolean,
                                          ByRef Abgelaufen As Boolean,
                                          ByRef CheckState As ECheckState) As Boolean
        Dim ActBox As WibuBox = Nothing

        If Not GetActiveBox(ActBox) Then
            If Show Then MessageBox.Show("Das Dongle wurde nicht gefunden!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            CheckState = ECheckState.NoBox
            Return False
        Else
            Return CheckAktivierungscode(Aktivierungscode, Show, IgnoreBoxSerial, Abgelaufen, CheckState, ProgrammID, Kundennummer, UserMode,
                                         Programmversion,
                                         ActBox.SerialNumber, Check)
        End If
    End Function

    ''' <summary>
    ''' Same field layout as a user code but with the prefix "AC". Each rejection sets a matching
    ''' CheckState. A passed check ends with OK or CodeExpired, and Abgelaufen is also set for an
    ''' expired code that passed.
    ''' </summary>
    Friend Shared Function CheckAktivierungscode(Aktivierungscode As String,
                                                 Show As Boolean,
                                                 IgnoreBoxSerial As Boolean,
                                                 ByRef Abgelaufen As Boolean,
                                                 ByRef CheckState As ECheckState,
                                                 ProgrammID As Integer,
                                                 Kundennummer As Integer,
                                                 UserMode As EUserMode,
                                                 ProgrammVersion As Integer,
                                                 BoxSerialNumber As String,
                                                 Check As Boolean) As Boolean
        Dim AC_User As EUserMode
        Dim splitted() As String

        If Aktivierungscode = String.Empty Then
            CheckState = ECheckState.NoCode
            Return False
        End If

        splitted = Aktivierungscode.Split({"-"c}, 9)

        If splitted.Length < 9 Then
            If Show Then MessageBox.Show("Der Aufbau des Aktivierungscodes ist nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.IncorrectCode
            Return False
        End If

        If splitted(0).ToUpper <> "AC" Then
            If Show Then MessageBox.Show("Dies ist kein Aktivierungscode!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            CheckState = ECheckState.IncorrectCode
            Return False
        End If

        If Not IsNumeric(splitted(1)) Then
            CheckState = ECheckState.IncorrectProgID
            Return False
        End If
        If CInt(splitted(1)) <> ProgrammID Then
            If Show Then MessageBox.Show("Dieser Aktivierungscode ist nicht für dieses Produkt!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            CheckState = ECheckState.DifferentProgID
            Return False
        End If

        ' The customer field is compared as a number, so "0100" matches customer 100.
        If Not IsNumeric(splitted(2)) OrElse CDbl(splitted(2)) <> Kundennummer Then
            If Show Then MessageBox.Show("Der Aktivierungscode ist nach dem ersten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.DifferentClientID
            Return False
        End If
        Dim kndnr As Double = CDbl(splitted(2))

        If Not IsNumeric(splitted(4)) OrElse splitted(4).Length < 4 Then
            CheckState = ECheckState.IncorrectUserMode
            Return False
        End If
        Dim temp As Integer = CInt(splitted(4).Substring(0, 1))

        Select Case temp
            Case 2  'Workstation Einzelplatz
                AC_User = EUserMode.Workstation
            Case 5  'CPU-Dongle, Server
                AC_User = EUserMode.LocalCPU
            Case 6 'Harddisk-Dongle, Server
                AC_User = EUserMode.LocalHardDisk
            Case 8  'Network-Dongle, Client
                AC_User = EUserMode.Network
            Case Else 'keine Gültige Nutzerversion
                AC_User = EUserMode.Undefined
                If Show Then MessageBox.Show("Dieser Aktivierungscode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
                CheckState = ECheckState.IncorrectUserMode
                Return False
        End Select

        ' A Network licence accepts an activation code of any mode. Every other licence mode must
        ' match the code's mode.
        If (UserMode <> AC_User) And (UserMode <> EUserMode.Network) Then
            CheckState = ECheckState.DifferentUserMode
            Return False
        End If

        If ProgrammVersion <> CInt(splitted(4).Substring(1, ProgrammVersion.ToString.Length)) Then
            If Show Then MessageBox.Show("Dieser Aktivierungscode ist nicht für diese Version geeignet!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.DifferentProgVersion
            Return False
        End If

        If Not IsNumeric(splitted(5)) Then
            If Show Then MessageBox.Show("Dieser Aktivierungscode ist nach dem vierten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.IncorrectBoxKey
            Return False
        ElseIf String.IsNullOrEmpty(BoxSerialNumber) Then
            If Show Then MessageBox.Show("Das Dongle wurde nicht gefunden!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            CheckState = ECheckState.NoBox
            Return False
        End If

        ' With IgnoreBoxSerial True a mismatch still records DifferentBoxKey but the check goes
        ' on. If it then succeeds, the final assignment overwrites DifferentBoxKey with OK or
        ' CodeExpired.
        If BoxSerialNumber.Replace("-", String.Empty) <> splitted(4).Substring(1 + ProgrammVersion.ToString.Length) & splitted(5) Then
            If Show Then MessageBox.Show("Falsches Dongle aufgesteckt!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            CheckState = ECheckState.DifferentBoxKey
            If Not IgnoreBoxSerial Then
                Return False
            End If
        End If

        If Not IsNumeric(splitted(6)) Then
            If Show Then MessageBox.Show("Dieser Aktivierungscode ist nach dem fünften Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.IncorrectCreateDate
            Return False
        End If
        Dim AC_Erstellt As Date = Date.FromOADate(CInt(CDbl(splitted(6)) + New Date(2000, 8, 23, 0, 0, 0).ToOADate))

        If Not IsNumeric(splitted(7)) Then
            If Show Then MessageBox.Show("Dieser Aktivierungscode ist nach dem sechsten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.IncorrectExpireDate
            Return False
        End If
        ' Field 7 counts days from a fixed base date that differs from the creation field's base.
        ' The same offset must be used when creating codes, or the dates come out wrong.
        Dim AC_Ablauf As Date = Date.FromOADate(CInt(CDbl(splitted(7)) + New Date(2004, 6, 20, 0, 0, 0).ToOADate))

        ' Expired means the expiry date lies before today's date on the local clock. A code that
        ' expires today still counts as valid.
        Abgelaufen = DateTime.Compare(AC_Ablauf, Date.Now.Date) < 0

        Select Case True
            Case splitted(8) = "143"
                Check = False
            Case splitted(8) = "007"
                Check = True
            Case Else
                If Show Then MessageBox.Show("Der Aktivierungscode ist nach dem siebten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
                CheckState = ECheckState.IncorrectCheck
                Return False
        End Select

        If Not IsNumeric(splitted(3)) Then
            Return False
        End If
        Dim help As Double = 0
        For i = 0 To splitted(5).Length - 1
            help += CInt(Mid(splitted(5), i + 1, 1))
        Next

        ' The user-code checksum plus 159. With the same fields as the user-code example (34794),
        ' a valid activation code has 34953 in field 3, so a user code cannot pass as an
        ' activation code.
        Dim result As Double = CInt(splitted(1))
        result += CInt(splitted(2))
        result += CInt(splitted(4))
        result += help
        result += CInt(splitted(6))
        result += CInt(splitted(7))
        result += CInt(splitted(8))
        result += 159

        If Math.Truncate(result) <> CDbl(splitted(3)) Then
            If Show Then MessageBox.Show("Der Aktivierungscode ist nach dem zweiten Bindestrich nicht korrekt.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information) 'SN AUFBAU
            CheckState = ECheckState.IncorrectCheckSum
            Return False
        End If

        CheckState = If(Abgelaufen, ECheckState.CodeExpired, ECheckState.OK)

        Return True
    End Function

    ''' <summary>
    ''' Looks for the product assistant in the system folder and then in the application folder, and
    ''' returns InstallationFailed when neither has it. It returns InstallationRunning as soon as
    ''' the process starts, without waiting for it to finish.
    ''' </summary>
    Public Shared Function StartProductAssistent(command As String, progId As Integer, callingApp As String) As RestoreResultEnum
        Dim FileName As String = Path.Combine(Environment.SystemDirectory, "ProductAssistant.exe")

        If Not File.Exists(FileName) Then
            FileName = Path.Combine(My.Application.Info.DirectoryPath, "ProductAssistant.exe")
            If Not File.Exists(FileName) Then
                Return RestoreResultEnum.InstallationFailed
            End If
        End If

        Dim args As String() = New String() {command, progId.ToString, callingApp}
        Dim psi As ProcessStartInfo = New ProcessStartInfo() With {
                .UseShellExecute = True,
                .WorkingDirectory = Path.GetPathRoot(FileName),
                .FileName = FileName,
                .WindowStyle = ProcessWindowStyle.Hidden,
                .Arguments = """" & String.Join($"{Chr(34)} {Chr(34)}", args) & """"
            }

        ' Path.Combine returns the second path when that path is absolute, so this checks the
        ' executable found above again.
        If Not File.Exists(Path.Combine(psi.WorkingDirectory, psi.FileName)) Then
            Throw New FileNotFoundException($"Datei {Path.Combine(psi.WorkingDirectory, psi.FileName)} wurde nicht gefunden!")
        End If

        Try
            Process.Start(psi)
            Return RestoreResultEnum.InstallationRunning
        Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
            Return RestoreResultEnum.Failed
        Catch ex As Exception
            Return RestoreResultEnum.Failed
        End Try
    End Function

    ''' <summary>
    ''' Runs the product assistant's delete command for a licence file and waits for it to exit.
    ''' Success is judged by the file being gone, not by the exit code.
    ''' </summary>
    Public Shared Function DeleteLicenseFile(licenseFile As String) As Boolean
        Dim FileName As String = Path.Combine(Environment.SystemDirectory, "ProductAssistant.exe")

        If Not File.Exists(FileName) Then
            FileName = Path.Combine(My.Application.Info.DirectoryPath, "ProductAssistant.exe")
            If Not File.Exists(FileName) Then
                Return False
            End If
        End If

        Dim args As String() = New String() {"DELETELICENSEFILE", licenseFile}
        Dim psi As ProcessStartInfo = New ProcessStartInfo() With {
                .UseShellExecute = True,
                .WorkingDirectory = Path.GetPathRoot(FileName),
                .FileName = FileName,
                .WindowStyle = ProcessWindowStyle.Hidden,
                .Arguments = """" & String.Join($"{Chr(34)} {Chr(34)}", args) & """"
            }

        If Not File.Exists(Path.Combine(psi.WorkingDirectory, psi.FileName)) Then
            Throw New FileNotFoundException($"Datei {Path.Combine(psi.WorkingDirectory, psi.FileName)} wurde nicht gefunden!")
        End If

        Try
            Process.Start(psi).WaitForExit()

            Return Not File.Exists(licenseFile)

        Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes the serial, makes sure a dongle driver and a valid box exist, then searches the
    ''' licence database for each found box's newest matching activation row, falling back to the
    ''' codes in the settings. It fills modules, limits and codes and sets the program mode. It
    ''' returns Success as soon as any valid activation was found, preferring one that has not
    ''' expired.
    ''' </summary>
    Friend Function Restore(strSeriennummer As String,
                            ByRef CheckState As ECheckState,
                            Optional ByRef FoundBoxes As Dictionary(Of String, WibuBox) = Nothing,
                            Optional ByRef ActiveBox As WibuBox = Nothing) As RestoreResultEnum
        Dim ActBox As WibuBox
        Dim GrenzenTexteExistieren As Boolean

        ' Cleared first so that only an activation validated in this run leads to Success.
        _blnValidAktivierungFound = False

        If Not CheckSeriennummer(strSeriennummer) Then
            CheckState = ECheckState.IncorrectSerialNumber
            Return RestoreResultEnum.Failed
        End If

        ' The serial passed the check above, so segment 1 is numeric and segment 3 starts with a
        ' known mode digit.
        Dim splitted() As String = strSeriennummer.Split("-"c)
        _intKundennummer = CInt(splitted(1))

        Select Case CInt(splitted(3).Substring(0, 1)) 'Netzwerkversion feststellen ist der erste Buchstabe
            Case 2  'Workstation Einzelplatz
                _UserMode = EUserMode.Workstation
            Case 5  'CPU-Dongle, Server
                _UserMode = EUserMode.LocalCPU
            Case 6 'Harddisk-Dongle, Server
                _UserMode = EUserMode.LocalHardDisk
            Case 8  'Network-Dongle, Client
                _UserMode = EUserMode.Network
            Case Else 'keine Gültige Nutzerversion
                CheckState = ECheckState.IncorrectUserMode
                Return RestoreResultEnum.Failed
        End Select

        ' Sets the check flag from the serial's own flag for the query and the code checks that
        ' follow.
        _blnCheck = splitted(4) = "007"

        ' Only dongle modes need the driver. Without it the user may start a driver installation,
        ' after which the restore ends with InstallationRunning or InstallationFailed and no
        ' licence data.
        If _UserMode = EUserMode.Network OrElse (_UserMode = EUserMode.Workstation) Then
            If _WibuKey Is Nothing Then
                If MessageBox.Show($"Es wurde kein Dongletreiber gefunden.{Environment.NewLine}Möchten Sie den Dongeltreiber jetzt herunterladen (dafür wird eine Internetverbindung benötigt) und installieren?", My.Application.Info.AssemblyName, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    Dim res As RestoreResultEnum = StartProductAssistent("UPDATE", 1001, Application.ExecutablePath)

                    If res <> RestoreResultEnum.InstallationRunning Then
                        MessageBox.Show("Es gab ein Problem, den Dongletreiber herunterzuladen und zu installieren. Versuchen Sie es manuell.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return RestoreResultEnum.InstallationFailed
                    Else
                        Return res
                    End If
                Else
                    CheckState = ECheckState.NoBox
                    Return RestoreResultEnum.Failed
                End If
            Else
                'Ab und zu gabs ein Bluescreen wegen eines Windows-7-Fehlers. mit Treiber-Version 4.1.0 scheint das nicht mehr der Fall zu sein.
                If _WibuKey.ComDriverVersion < 410 Then
                    MessageBox.Show($"Sie verwenden einen veralteten Dongletreiber.{Environment.NewLine}Bitte verwenden Sie einen neueren um mögliche{Environment.NewLine}Probleme zu vermeiden.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If

        ' InstallNewVersion passes in the boxes and the active box from the current w, so the
        ' dongles are not enumerated again. Without both, CheckForBox searches, and a failure
        ' marks the licence as having no box.
        If _ActiveBox Is Nothing AndAlso ((FoundBoxes Is Nothing) Or (ActiveBox Is Nothing)) Then
            If Not CheckForBox() Then
                _ProtectionSource = EProtectionSource.psSettings
                _ProgrammModus = EProgrammModus.KeineWibuBox
                CheckState = ECheckState.NoBox
                Return RestoreResultEnum.Failed
            End If
        ElseIf (Not FoundBoxes Is Nothing) AndAlso (Not ActiveBox Is Nothing) Then
            _FoundBoxes = FoundBoxes
            _ActiveBox = ActiveBox
        End If

        ' Each found box is tried in turn. A box for which a valid but expired activation exists
        ' does not stop the search for an unexpired one.
        For Each ActBox In _FoundBoxes.Values
            Dim sql As String

            _strSerialText = ActBox.SerialNumber

            ' Builds a query for this customer, program, version and mode and for the box's serial
            ' with or without hyphens. It also reports that limit and module texts exist, which
            ' loads the descriptions below.
            sql = GetSqlCommandAktivierung(GrenzenTexteExistieren,
                                           _intKundennummer,
                                           _intProgrammID,
                                           _intProgrammVersion,
                                           _UserMode, ActBox.SerialNumber, _blnCheck)

            If GrenzenTexteExistieren Then
                ModulUndGrenzenbezeichnungenAuslesen()
            End If

            Dim blnAbgelaufen As Boolean
            Dim Aktivierungscodeeco As String
            Dim Nutzercodeeco As String

            Aktivierungscodeeco = "Kein Datensatz"
            Nutzercodeeco = "Nicht vorhanden"

            ' Stores the serial. An empty serial is allowed here as a reset, so the setter does
            ' not throw.
            SetSerialNumber(strSeriennummer, String.IsNullOrEmpty(strSeriennummer))
            Me._ProtectionSource = EProtectionSource.psNone
            _ProgrammModus = EProgrammModus.NichtAktiviert

            Dim LastError As Exception = Nothing

            ' A reader that is Nothing means the database could not be queried. The loop then
            ' keeps psNone and NichtAktiviert for this box.
            Using LizenzDr As OleDbDataReader = DatenbankOleDb.OpenDataReader(New OleDbConnection(w.LizenzDBConnectionString), sql, False, LastError)
                If Not LizenzDr Is Nothing Then
                    _ProtectionSource = EProtectionSource.psLizenceDB

                    ' Only the first row is read, and the query sorts by creation date descending,
                    ' so it is the newest matching activation.
                    If LizenzDr.HasRows Then
                        LizenzDr.Read()
                        Aktivierungscodeeco = DatenbankOleDb.Value(LizenzDr, "AC_Code", "Kein Datensatz")
                        Nutzercodeeco = DatenbankOleDb.Value(LizenzDr, "NC_Code", "Nicht vorhanden")
                        ReadModulUndGrenzenWerte(LizenzDr, GrenzenTexteExistieren)

                        Nutzercode = DatenbankOleDb.Value(LizenzDr, "NC_Code", String.Empty)
                        Aktivierungscode = Aktivierungscodeeco

                        ' Validates the row's activation code strictly against this box. A pass
                        ' with Abgelaufen set gives LizenzAbgelaufen, otherwise
                        ' LizenzNichtAbgelaufen, and either way the activation counts as found.
                        If CheckAktivierungscode(Aktivierungscodeeco, False, False,
                                             blnAbgelaufen, CheckState, _intProgrammID, _intKundennummer, _UserMode, _intProgrammVersion, ActBox.SerialNumber,
                                             _blnCheck) Then
                            Me._ProgrammModus = If(blnAbgelaufen, EProgrammModus.LizenzAbgelaufen, EProgrammModus.LizenzNichtAbgelaufen)
                            _blnValidAktivierungFound = True
                        Else
                            Me._ProgrammModus = EProgrammModus.NichtAktiviert
                            SetSerialNumber(strSeriennummer, String.IsNullOrEmpty(strSeriennummer))
                        End If
                    End If

                    ' With no row, or a row whose code failed, the activation code kept by the
                    ' settings provider is tried instead. That code is checked against _ActiveBox,
                    ' not the box of this loop pass.
                    If (Aktivierungscodeeco = "Kein Datensatz") Or (_ProgrammModus = EProgrammModus.NichtAktiviert) Then
                        _ProtectionSource = EProtectionSource.psSettings

                        Aktivierungscodeeco = _settingsProvider.AktivierungAC_Code
                        If CheckAktivierungscode(Aktivierungscodeeco, False, False, blnAbgelaufen, CheckState) Then
                            Aktivierungscode = Aktivierungscodeeco.ToUpper

                            If Me.CheckNutzercode(_settingsProvider.AktivierungAC_Code, False, False) Then
                                Nutzercode = _settingsProvider.AktivierungAC_Code.ToUpper
                            End If

                            ' Only OK and CodeExpired change the mode. A passed check from the
                            ' settings does not set _blnValidAktivierungFound, so on its own it
                            ' does not make Restore return Success.
                            Select Case CheckState
                                Case ECheckState.CodeExpired
                                    Me._ProgrammModus = EProgrammModus.LizenzAbgelaufen
                                Case ECheckState.OK
                                    Me._ProgrammModus = EProgrammModus.AktiviertKeinLizenzEintrag
                            End Select

                        End If
                    Else
                        ' When the row holds no valid user code, one is generated for this box
                        ' from the creation and expiry dates of the current activation code.
                        If Not CheckNutzercode(Nutzercodeeco, False, False) Then
                            Dim NCErstellt As DateTime = GetAktivierungscodeDatum(True, False)
                            Dim NCAblauf As DateTime = GetAktivierungscodeDatum(False, False)

                            Nutzercodeeco = CreateNutzercode(_intProgrammID,
                                                                  _intKundennummer,
                                                                  _UserMode, _intProgrammVersion, ActBox,
                                                                  NCErstellt, NCAblauf, _blnCheck)
                        End If

                        _settingsProvider.AktivierungAC_Code = Nutzercodeeco.ToUpper

                        Nutzercode = Nutzercodeeco.ToUpper
                    End If
                End If
            End Using

            ' Makes the box that carried the valid activation the active box, so later date and
            ' code checks use that box.
            If _blnValidAktivierungFound Then
                If _ActiveBox.SerialNumber <> ActBox.SerialNumber Then
                    _ActiveBox = ActBox
                End If

                If _ProgrammModus = EProgrammModus.LizenzNichtAbgelaufen Then
                    Exit For
                End If
            End If
        Next

        ' Success depends only on the flag. The mode may still be LizenzAbgelaufen when only
        ' expired activations were found.
        If _blnValidAktivierungFound Then
            Return RestoreResultEnum.Success
        End If

        Return RestoreResultEnum.Failed
    End Function

    ''' <summary>
    ''' Gibt das SQL Statement für die Aktivierungen zurück
    ''' </summary>
    Private Function GetSqlCommandAktivierung(ByRef GrenzenTexteExistieren As Boolean,
                                              Kundennummer As Integer,
                                              ProgrammID As Integer,
                                              ProgrammVersion As Integer,
                                              UserMode As EUserMode,
                                              SerialNumber As String,
                                              Check As Boolean) As String
        ' Always reports that texts exist, so Restore loads the descriptions from ModuleGrenzen
        ' and ReadModulUndGrenzenWerte reads the _Text columns every time.
        GrenzenTexteExistieren = True

        ' Selects every activation column, keeps rows whose Netz equals the numeric EUserMode or 0
        ' and whose DongleNr equals the box serial with or without hyphens, and sorts the newest
        ' first. The placeholders %1 to %7 are filled by Replace, and single quotes in the dongle
        ' numbers are doubled for the SQL string literal.
        Return ("SELECT Aktivierungen.Erstellt, Aktivierungen.KD, Aktivierungen.ProgID, " _
                & "Aktivierungen.Ver, Aktivierungen.Netz, Aktivierungen.DongleNr, Aktivierungen.Check, " _
                & "Aktivierungen.NC_Erstellt, Aktivierungen.NC_Code, Aktivierungen.NC_eMail, " _
                & "Aktivierungen.NC_Fax, Aktivierungen.NC_Tele, Aktivierungen.NC_Ansprechpartner, " _
                & "Aktivierungen.NC_Ersteller, Aktivierungen.AC_Erstellt, Aktivierungen.AC_Ablauf, " _
                & "Aktivierungen.AC_Code, Aktivierungen.AC_Notiz, Aktivierungen.AC_Ersteller, " _
                & "Aktivierungen.AC_gesendet, Aktivierungen.Activ, Aktivierungen.Grenze01, " _
                & "Aktivierungen.Grenze02, Aktivierungen.Grenze03, Aktivierungen.Grenze04, " _
                & "Aktivierungen.Grenze05, Aktivierungen.Grenze06, Aktivierungen.Grenze07, " _
                & "Aktivierungen.Grenze08, Aktivierungen.Grenze09, Aktivierungen.Modul01, " _
                & "Aktivierungen.Modul02, Aktivierungen.Modul03, Aktivierungen.Modul04, " _
                & "Aktivierungen.Modul05, Aktivierungen.Modul06, Aktivierungen.Modul07, " _
                & "Aktivierungen.Modul08, Aktivierungen.Modul09, Aktivierungen.Grenze01_Text, " _
                & "Aktivierungen.Grenze02_Text, Aktivierungen.Grenze03_Text, Aktivierungen.Grenze04_Text, " _
                & "Aktivierungen.Grenze05_Text, Aktivierungen.Grenze06_Text, Aktivierungen.Grenze07_Text, " _
                & "Aktivierungen.Grenze08_Text, Aktivierungen.Grenze09_Text, Aktivierungen.Modul01_Text, " _
                & "Aktivierungen.Modul02_Text,Aktivierungen.Modul03_Text,Aktivierungen.Modul04_Text,Aktivierungen.Modul05_Text,Aktivierungen.Modul06_Text,Aktivierungen.Modul07_Text,Aktivierungen.Modul08_Text, Aktivierungen.Modul09_Text " _
                & "FROM Aktivierungen GROUP BY Aktivierungen.Erstellt, Aktivierungen.KD, " _
                & "Aktivierungen.ProgID, Aktivierungen.Ver, Aktivierungen.Netz, " _
                & "Aktivierungen.DongleNr, Aktivierungen.Check, Aktivierungen.NC_Erstellt, " _
                & "Aktivierungen.NC_Code, Aktivierungen.NC_eMail, Aktivierungen.NC_Fax, " _
                & "Aktivierungen.NC_Tele, Aktivierungen.NC_Ansprechpartner, Aktivierungen.NC_Ersteller, " _
                & "Aktivierungen.AC_Erstellt, Aktivierungen.AC_Ablauf, Aktivierungen.AC_Code, " _
                & "Aktivierungen.AC_Notiz, Aktivierungen.AC_Ersteller, Aktivierungen.AC_gesendet, " _
                & "Aktivierungen.Activ, Aktivierungen.Grenze01, Aktivierungen.Grenze02, " _
                & "Aktivierungen.Grenze03, Aktivierungen.Grenze04, Aktivierungen.Grenze05, " _
                & "Aktivierungen.Grenze06, Aktivierungen.Grenze07, Aktivierungen.Grenze08, " _
                & "Aktivierungen.Grenze09, Aktivierungen.Modul01, Aktivierungen.Modul02, " _
                & "Aktivierungen.Modul03, Aktivierungen.Modul04, Aktivierungen.Modul05, " _
                & "Aktivierungen.Modul06, Aktivierungen.Modul07, Aktivierungen.Modul08, " _
                & "Aktivierungen.Modul09, Aktivierungen.Grenze01_Text, Aktivierungen.Grenze02_Text, " _
                & "Aktivierungen.Grenze03_Text, Aktivierungen.Grenze04_Text, Aktivierungen.Grenze05_Text, " _
                & "Aktivierungen.Grenze06_Text, Aktivierungen.Grenze07_Text, Aktivierungen.Grenze08_Text, " _
                & "Aktivierungen.Grenze09_Text, Aktivierungen.Modul01_Text, Aktivierungen.Modul02_Text," _
                & "Aktivierungen.Modul03_Text,Aktivierungen.Modul04_Text,Aktivierungen.Modul05_Text," _
                & "Aktivierungen.Modul06_Text,Aktivierungen.Modul07_Text,Aktivierungen.Modul08_Text, Aktivierungen.Modul09_Text " _
                & "HAVING (Aktivierungen.KD = %1) AND (Aktivierungen.ProgID = %2) AND (Aktivierungen.Ver = %3) " _
                & "AND ((Aktivierungen.Netz = %4) OR (Aktivierungen.Netz = 0)) " _
                & "AND ((Aktivierungen.DongleNr = '%5') OR (Aktivierungen.DongleNr = '%6')) " _
                & "AND (Aktivierungen.Check = %7) " _
                & "ORDER BY Aktivierungen.Erstellt DESC;").Replace("%1", Kundennummer.ToString).Replace("%2", ProgrammID.ToString).Replace("%3", ProgrammVersion.ToString).Replace("%4", CInt(UserMode).ToString).Replace("%5", SerialNumber.ToString.Replace("'", "''")).Replace("%6", SerialNumber.ToString.Replace("-", String.Empty).Replace("'", "''")).Replace("%7", If(Check, "True", "False"))
    End Function


    ''' <summary>
    ''' Copies the nine limit and module values, and their texts when present, from the current row
    ''' into _Grenzen and _Module, creating entries that are missing. A no-check licence keeps
    ''' whatever is already stored.
    ''' </summary>
    Private Sub ReadModulUndGrenzenWerte(DataReader As OleDbDataReader, GrenzenTexteExistieren As Boolean)
        If IsNoCheckLicense Then Return

        Dim wk1 As Integer
        Dim lizenzWert As Integer

        ' Column names are built with two digits, so index 1 reads "Grenze01", "Modul01" and their
        ' "_Text" columns.
        For wk1 = 1 To 9
            If GrenzenTexteExistieren Then
                Dim lizenzText As String

                lizenzText = DatenbankOleDb.Value(DataReader, $"Grenze{wk1:00}_Text", String.Empty)

                If Not _Grenzen.ContainsKey(wk1) Then
                    _Grenzen.Add(wk1,
                                 New Lizenzeintrag(wk1, String.Empty, String.Empty, False, False, 0))
                End If

                _Grenzen.Item(wk1).Funktion = lizenzText

                lizenzText = DatenbankOleDb.Value(DataReader, $"Modul{wk1:00}_Text", String.Empty)

                If Not _Module.ContainsKey(wk1) Then
                    _Module.Add(wk1, New Lizenzeintrag(wk1, String.Empty, String.Empty, True, False, 0))
                End If

                _Module.Item(wk1).Funktion = lizenzText
            End If

            ' A missing or null column reads as 0.
            lizenzWert = DatenbankOleDb.Value(DataReader, $"Grenze{wk1:00}", 0)

            If Not _Grenzen.ContainsKey(wk1) Then
                _Grenzen.Add(wk1, New Lizenzeintrag(wk1, String.Empty, String.Empty, False, False, 0))
            End If

            _Grenzen.Item(wk1).Wert = lizenzWert

            lizenzWert = DatenbankOleDb.Value(DataReader, $"Modul{wk1:00}", 0)

            If Not _Module.ContainsKey(wk1) Then
                _Module.Add(wk1, New Lizenzeintrag(wk1, String.Empty, String.Empty, True, False, 0))
            End If

            _Module.Item(wk1).Wert = lizenzWert
        Next
    End Sub

    ''' <summary>
    ''' Adds default limits and modules from the JSON file for indexes not yet present, so values
    ''' from the database take precedence. A missing file changes nothing. Any read or parse error
    ''' empties both dictionaries entirely.
    ''' </summary>
    Private Sub ReadModuleUndGrenzenWerteFromFile()
        Try
            If IO.File.Exists(PathToModulesFile(ProgrammID)) Then
                Dim modulfile As ModulesFile = JsonConvert.DeserializeObject(Of ModulesFile)(IO.File.ReadAllText(PathToModulesFile(ProgrammID)))

                ' A file without a Grenzen or Modules list deserializes to Nothing there, and the
                ' empty list skips that loop.
                For Each limit In If(modulfile?.Grenzen, New List(Of ModulesFile.ModuleEntry))
                    If Not _Grenzen.ContainsKey(limit.Id) Then
                        _Grenzen.Add(limit.Id, New Lizenzeintrag(limit.Id, limit.Name, String.Empty, False, True, limit.Value))
                    End If
                Next

                For Each module1 In If(modulfile?.Modules, New List(Of ModulesFile.ModuleEntry))
                    If Not _Module.ContainsKey(module1.Id) Then
                        _Module.Add(module1.Id, New Lizenzeintrag(module1.Id, module1.Name, String.Empty, True, True, module1.Value))
                    End If
                Next
            End If
        Catch ex As Exception
            _Grenzen.Clear()
            _Module.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Liest die Module und Grenzen Bezeichnungen aus der Lizenzdatenbank in das Protection Objekt herein
    ''' </summary>
    Private Sub ModulUndGrenzenbezeichnungenAuslesen()
        ' Loads the descriptions and the visibility for this program and version from the
        ' ModuleGrenzen table. The Modul column decides whether an index goes to _Module or
        ' _Grenzen, and missing entries are created with value 0.
        Const TABELLENNAME As String = "ModuleGrenzen"

        Using TmpDT As DataTable = DatenbankOleDb.CreateDataTableFromSQL($"SELECT * FROM {TABELLENNAME} Where ProgID={Datenbank.ToDBString(_intProgrammID)} AND ProgVer={Datenbank.ToDBString(_intProgrammVersion)}", TABELLENNAME, w.LizenzDBConnectionString)
            For Each dbr As DataRow In TmpDT.Rows
                Dim index As Integer = Datenbank.Value(dbr, "Modul-Grenze", -1)
                Dim modul As Boolean = Datenbank.Value(dbr, "Modul", False)
                ' A row without a Sichtbar value counts as visible.
                Dim sichtbar As Boolean = Datenbank.Value(dbr, "Sichtbar", 1) = 1
                Dim text As String = Datenbank.Value(dbr, "Beschreibung", String.Empty)

                If modul Then
                    If Not _Module.ContainsKey(index) Then
                        _Module.Add(index, New Lizenzeintrag(index, String.Empty, String.Empty, True, False, 0))
                    End If

                    Dim lizenz As Lizenzeintrag = _Module.Item(index)
                    lizenz.IstModul = True
                    lizenz.IstSichtbar = sichtbar
                    lizenz.Beschreibung = text
                Else
                    If Not _Grenzen.ContainsKey(index) Then
                        _Grenzen.Add(index, New Lizenzeintrag(index, String.Empty, String.Empty, False, False, 0))
                    End If

                    Dim lizenz As Lizenzeintrag = _Grenzen.Item(index)
                    lizenz.IstModul = False
                    lizenz.IstSichtbar = sichtbar
                    lizenz.Beschreibung = text
                End If
            Next
        End Using
    End Sub

    Private _Seriennummer As String

    ''' <summary>
    ''' Set by the constructor from the settings, by RestoreProtection from the serial found, and by
    ''' Restore and SetSerialNumber. IsNoCheckLicense and WibuKeyPresent read it.
    ''' </summary>
    Public ReadOnly Property Seriennummer As String
        Get
            Return _Seriennummer
        End Get
    End Property

    ''' <summary>
    ''' Only stores the value. An empty serial throws unless it is marked as a reset.
    ''' </summary>
    Private Sub SetSerialNumber(serialNumber As String, resetSerialNumber As Boolean)
        If String.IsNullOrEmpty(serialNumber) AndAlso Not resetSerialNumber Then
            Throw New ArgumentOutOfRangeException("Seriennummer darf nicht leer sein!")
        End If

        _Seriennummer = serialNumber
    End Sub

    Private Sub ResetSerialNumber()
        _Seriennummer = String.Empty
    End Sub

    ''' <summary>
    ''' Clears the serial in the registry and then in this instance. The program mode falls back to
    ''' DemoKeineSeriennummer.
    ''' </summary>
    Public Function ResetSerialNumber(serialNumberSource As SerialNumberSource) As Boolean
        Return SetSerialNumber(String.Empty, True, serialNumberSource)
    End Function

    Public Function SetSerialNumber(serialNumber As String, serialNumberSource As SerialNumberSource) As Boolean
        Return SetSerialNumber(serialNumber, False, serialNumberSource)
    End Function

    ''' <summary>
    ''' Registers a new serial: it writes it to the registry, decodes it, looks for a dongle and
    ''' derives the user-code grace period and the activation state. The result is written to the
    ''' settings provider. It returns False when the registry write fails or no box is found. A
    ''' malformed serial is cleared and still returns True.
    ''' </summary>
    Private Function SetSerialNumber(serialNumber As String, resetSerialNumber As Boolean, serialNumberSource As SerialNumberSource) As Boolean
        Dim Kundennummer As Integer
        Dim UserMode As EUserMode = EUserMode.Undefined
        Dim Abgelaufen As Boolean = True

        If String.IsNullOrEmpty(serialNumber) AndAlso Not resetSerialNumber Then
            Throw New Exception("Es wurde versucht eine leere Seriennummer zu speichern.")
        End If

        Dim checkstate As ECheckState

        ' The registry write comes first. A failed write returns before any field of this instance
        ' changes.
        If Not SetSeriennummer(My.Application.Info, serialNumber, resetSerialNumber, serialNumberSource, _settingsProvider) Then
            Return False
        End If

        SetSerialNumber(serialNumber, resetSerialNumber)

        ' An empty serial after a reset means demo mode without customer or user code, and nothing
        ' is written to the settings.
        If Seriennummer = String.Empty Then
            _ProgrammModus = EProgrammModus.DemoKeineSeriennummer
            _intKundennummer = 0
            _UserMode = EUserMode.Undefined
            Nutzercode = String.Empty
            Return True

        ElseIf Not CheckSeriennummer(serialNumber, True, Kundennummer, UserMode) Then
            _ProgrammModus = EProgrammModus.FalscheSeriennummerPrüfnummerOderAufbau
            _intKundennummer = 0
            _UserMode = EUserMode.Undefined
            Nutzercode = String.Empty
            Me.ResetSerialNumber()

            Return True
        Else
            ' Stays KeineWibuBox unless CheckForBox finds a valid box for the decoded mode.
            _ProgrammModus = EProgrammModus.KeineWibuBox
            _intKundennummer = Kundennummer
            _UserMode = UserMode
            Nutzercode = String.Empty
            Dim retStatus As Boolean = False

            If CheckForBox() Then

                _ProgrammModus = EProgrammModus.NichtAktiviert

                Dim ActiveBox As WibuBox = Nothing
                If GetActiveBox(ActiveBox) Then
                    'Nutzercodes
                    If Me.CheckNutzercode(_settingsProvider.AktivierungAC_Code, False, False) = False Then
                        Dim NCErstellt As DateTime = Now.Date
                        Dim NCAblauf As DateTime

                        ' A code that is valid except for the box serial keeps its creation date,
                        ' so changing the dongle does not restart the grace period.
                        If CheckNutzercode(_settingsProvider.AktivierungAC_Code, False, True) Then
                            Me.Nutzercode = _settingsProvider.AktivierungAC_Code
                            NCErstellt = GetNutzercodeDatum(True, True)
                        End If

                        ' The grace period is ten days from creation. Created 3 days ago, the code
                        ' expires in 7 days and gives NichtAktiviertInnerhalbWartezeit. Created 12
                        ' days ago, it expired 2 days ago and gives
                        ' NichtAktiviertAußerhalbWartezeit.
                        NCAblauf = NCErstellt.AddDays(10)

                        Nutzercode = CreateNutzercode(_intProgrammID, _intKundennummer,
                                                       UserMode, _intProgrammVersion, ActiveBox,
                                                       NCErstellt, NCAblauf, False)

                        ' NutzercodeAblauf validates Nutzercode against the active box. If that
                        ' fails it returns Nothing, which is DateTime.MinValue, so the period
                        ' counts as over.
                        If NutzercodeAblauf < Now.Date Then
                            _ProgrammModus = EProgrammModus.NichtAktiviertAußerhalbWartezeit

                        Else
                            _ProgrammModus = EProgrammModus.NichtAktiviertInnerhalbWartezeit
                        End If

                        ' An activation code that passes overrides the grace period mode. Its
                        ' expiry against today's corrected date then decides between
                        ' LizenzAbgelaufen and AktiviertKeinLizenzEintrag.
                        If CheckAktivierungscode(_settingsProvider.AktivierungAC_Code, False, False, Abgelaufen, checkstate) Then
                            Me.Aktivierungscode = _settingsProvider.AktivierungAC_Code

                            If AktivierungscodeAblauf < Now.Date Then
                                _ProgrammModus = EProgrammModus.LizenzAbgelaufen

                            Else
                                _ProgrammModus = EProgrammModus.AktiviertKeinLizenzEintrag
                            End If
                        Else
                            Me.Aktivierungscode = String.Empty
                        End If

                    Else
                        ' The stored code is already a valid user code for this box and is kept as
                        ' it is.
                        Me.Nutzercode = _settingsProvider.AktivierungAC_Code

                        If NutzercodeAblauf < Now.Date Then
                            _ProgrammModus = EProgrammModus.NichtAktiviertAußerhalbWartezeit

                        Else
                            _ProgrammModus = EProgrammModus.NichtAktiviertInnerhalbWartezeit
                        End If

                        If CheckAktivierungscode(_settingsProvider.AktivierungAC_Code, False, False, Abgelaufen, checkstate) Then
                            Me.Aktivierungscode = _settingsProvider.AktivierungAC_Code

                            If Abgelaufen Then
                                _ProgrammModus = EProgrammModus.LizenzAbgelaufen

                            Else
                                _ProgrammModus = EProgrammModus.AktiviertKeinLizenzEintrag
                            End If
                        End If
                    End If
                    retStatus = True
                Else
                    _ProgrammModus = EProgrammModus.KeineWibuBox

                    retStatus = False
                End If

            Else
                ' When no box is found, the CPU and hard-disk modes fall back to demo mode, and
                ' the dongle modes report the missing dongle.
                _ProgrammModus = EProgrammModus.KeineWibuBox

                If Not UserMode = EUserMode.Workstation AndAlso Not UserMode = EUserMode.Network Then
                    _ProgrammModus = EProgrammModus.DemoKeineSeriennummer
                End If

                retStatus = False
            End If

            ' Persists the decoded state, the codes, the active box's serial (Nothing when none is
            ' set) and the mode, for the next start.
            _settingsProvider.Seriennummer = Me.Seriennummer
            _settingsProvider.AktivierungCheck = If(_blnCheck, 1, 0)
            _settingsProvider.AktivierungAC_Code = Aktivierungscode
            _settingsProvider.AktivierungDongleNr = _ActiveBox?.SerialNumber
            _settingsProvider.AktivierungKD = _intKundennummer
            _settingsProvider.AktivierungNC_Code = Nutzercode
            _settingsProvider.AktivierungNetz = _UserMode
            _settingsProvider.AktivierungProgID = _intProgrammID
            _settingsProvider.AktivierungVer = _intProgrammVersion
            _settingsProvider.Save()

            Return retStatus
        End If
    End Function

    ''' <summary>
    ''' Both dates return Nothing, that is DateTime.MinValue, when the code does not validate
    ''' against the active box.
    ''' </summary>
    ReadOnly Property NutzercodeErstellt() As DateTime
        Get
            Return GetNutzercodeDatum(True, False)
        End Get
    End Property

    ReadOnly Property NutzercodeAblauf() As DateTime
        Get
            Return GetNutzercodeDatum(False, False)
        End Get
    End Property

    ReadOnly Property AktivierungscodeErstellt() As DateTime
        Get
            Return GetAktivierungscodeDatum(True, False)
        End Get
    End Property

    ''' <summary>
    ''' Reads a date from the current user code, checked against the active box. Without a box it
    ''' returns Nothing, which is DateTime.MinValue.
    ''' </summary>
    Private Function GetNutzercodeDatum(ByVal Erstellt As Boolean, IgnoreBoxSerial As Boolean) As DateTime
        Dim ActBox As WibuBox = Nothing

        If Not GetActiveBox(ActBox) Then Return Nothing

        Return GetNutzercodeDatum(Nutzercode,
                                  Erstellt,
                                  IgnoreBoxSerial,
                                  ProgrammID,
                                  Kundennummer,
                                  UserMode,
                                  Programmversion,
                                  ActBox.SerialNumber, Check)
    End Function

    ''' <summary>
    ''' Returns the creation or expiry date of a user code after checking the whole code, otherwise
    ''' Nothing. Erstellt selects field 6 and its base date, or field 7 and the later base date, the
    ''' same pairs that CheckNutzercode uses.
    ''' </summary>
    Friend Shared Function GetNutzercodeDatum(Nutzercode As String,
                                              Erstellt As Boolean,
                                              IgnoreBoxSerial As Boolean,
                                              ProgrammID As Integer,
                                              Kundennummer As Integer,
                                              UserMode As EUserMode,
                                              Programmversion As Integer,
                                              BoxSerialNumber As String,
                                              Check As Boolean) As DateTime
        Dim Index As Integer
        Dim WhileDate As Date

        Index = If(Erstellt, 6, 7)
        WhileDate = If(Erstellt, #8/23/2000#, #6/20/2004#)

        If CheckNutzercode(Nutzercode,
                           False,
                           IgnoreBoxSerial,
                           ProgrammID,
                           Kundennummer,
                           UserMode,
                           Programmversion,
                           BoxSerialNumber, Check) Then
            ' The field is a whole number of days added to the base date.
            Return Date.FromOADate(CInt(Split(Nutzercode, "-", -1)(Index)) + WhileDate.ToOADate())
        Else
            Return Nothing
        End If
    End Function

    Private Function GetAktivierungscodeDatum(ByVal Erstellt As Boolean, IgnoreBoxSerial As Boolean) As DateTime
        Dim ActBox As WibuBox = Nothing

        If Not GetActiveBox(ActBox) Then Return Nothing

        Return GetAktivierungscodeDatum(Aktivierungscode,
                                        ProgrammID,
                                        Kundennummer,
                                        UserMode,
                                        Programmversion,
                                        ActBox.SerialNumber, Check, Erstellt,
                                        IgnoreBoxSerial)
    End Function

    ''' <summary>
    ''' Same as GetNutzercodeDatum for activation codes. A code that passes but has expired still
    ''' returns its dates.
    ''' </summary>
    Friend Shared Function GetAktivierungscodeDatum(Aktivierungscode As String,
                                                    ProgrammID As Integer,
                                                    Kundennummer As Integer,
                                                    UserMode As EUserMode,
                                                    Programmversion As Integer,
                                                    BoxSerialNumber As String,
                                                    Check As Boolean,
                                                    Erstellt As Boolean,
                                                    IgnoreBoxSerial As Boolean) As DateTime
        Dim Index As Integer
        Dim WhileDate As Date

        Index = If(Erstellt, 6, 7)
        WhileDate = If(Erstellt, #8/23/2000#, #6/20/2004#)

        Dim temp As ECheckState
        Dim tmp As Boolean

        If CheckAktivierungscode(Aktivierungscode, False, IgnoreBoxSerial, tmp, temp, ProgrammID, Kundennummer, UserMode, Programmversion, BoxSerialNumber,
                                 Check) Then
            Return Date.FromOADate(CInt(Aktivierungscode.Split("-"c)(Index)) + WhileDate.ToOADate())
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Inverse of the date fields: the number of days from the base date to Datum's date, with the
    ''' time of day dropped. A date 100 days after the creation base gives 100 for field 6.
    ''' </summary>
    Friend Shared Function GetNutzercodeDatum(Datum As DateTime, Erstellt As Boolean) As Double
        Return Datum.Date.ToOADate - If(Erstellt, #8/23/2000#, #6/20/2004#).ToOADate()
    End Function

    ''' <summary>
    ''' A no-check licence reports a fixed far-future expiry. Every other licence reads field 7 of
    ''' the current activation code, or gets DateTime.MinValue when that code does not validate.
    ''' </summary>
    ReadOnly Property AktivierungscodeAblauf() As DateTime
        Get
            If IsNoCheckLicense Then
                Return New Date(2999, 12, 31)
            Else
                Return GetAktivierungscodeDatum(False, False)
            End If
        End Get
    End Property

    ReadOnly Property Kundennummer() As Integer
        Get
            Return _intKundennummer
        End Get
    End Property

    ''' <summary>
    ''' A no-check licence always reports active, whatever Restore or SetSerialNumber stored.
    ''' </summary>
    ReadOnly Property ProgrammModus() As EProgrammModus
        Get
            If IsNoCheckLicense Then
                Return EProgrammModus.LizenzNichtAbgelaufen
            End If

            Return _ProgrammModus
        End Get
    End Property

    ''' <summary>
    ''' Usable modes are active, activated without a licence row, and unactivated within the grace
    ''' period. Expired licences and an expired grace period do not count.
    ''' </summary>
    ReadOnly Property LizenzOK() As Boolean
        Get
            Return (ProgrammModus = EProgrammModus.NichtAktiviertInnerhalbWartezeit) Or (ProgrammModus = EProgrammModus.AktiviertKeinLizenzEintrag) Or
                   (ProgrammModus = EProgrammModus.LizenzNichtAbgelaufen)
        End Get
    End Property

    ''' <summary>
    ''' Builds pseudo dongles from hardware data for the CPU and hard-disk modes. Each hash becomes
    ''' a box carrying this program's user code. Other modes get an empty dictionary.
    ''' </summary>
    Private Shared Function GetCalcedBoxes(ProgrammID As Integer,
                                           UserMode As EUserMode,
                                           VolumeSerialNumber As String) As Dictionary(Of String, WibuBox)
        Dim CalcedBoxes As New Dictionary(Of String, WibuBox)
        Dim ProcessorIDs As New List(Of Integer)

        Select Case UserMode
            Case EUserMode.LocalCPU
                Using WMIClass As New ManagementClass("Win32_Processor")
                    For Each WMIObj As ManagementObject In WMIClass.GetInstances()
                        ' Each processor contributes the hash of its ProcessorID value, so a
                        ' multi-processor machine yields several boxes.
                        ProcessorIDs.Add(WMIObj("ProcessorID").GetHashCode)
                    Next
                End Using
            Case EUserMode.LocalHardDisk
                For Each HardDisk As Win32_LogicalDisk In WMI.GetAllManagementObjects_Win32_LogicalDisk.Values
                    ' With no volume filter, every disk is hashed as "serial|size". With a filter,
                    ' only the matching disk is hashed, and the loop stops there.
                    If String.IsNullOrEmpty(VolumeSerialNumber) Or VolumeSerialNumber = HardDisk.VolumeSerialNumber Then
                        ProcessorIDs.Add(String.Format("{0}|{1}", HardDisk.VolumeSerialNumber, HardDisk.Size.ToString).GetHashCode)
                        If Not String.IsNullOrEmpty(VolumeSerialNumber) AndAlso VolumeSerialNumber = HardDisk.VolumeSerialNumber Then
                            Exit For
                        End If
                    End If
                Next
            Case Else
                Return CalcedBoxes
        End Select

        For Each prID As Integer In ProcessorIDs
            ' Only positive hashes are used. A hash of 0 is skipped.
            prID = Math.Abs(prID)
            If prID > 0 Then
                Try
                    ' The first three digits become the high part and the rest the low part. A
                    ' hash of 123456789 gives the box "123-456789". With three digits or fewer the
                    ' low part is empty, CInt throws and the hash is skipped.
                    Dim prIDPart1 As Integer = CInt((prID.ToString & "   ").Substring(0, 3))
                    Dim prIDPart2 As Integer = CInt(prID.ToString.Substring(3))
                    Dim box As New WibuBox($"{prIDPart1}-{prIDPart2}",
                                           prIDPart1,
                                           prIDPart2,
                                           "Local",
                                           WibuBox.ESubsystemType.wkSbUnknown,
                                           WibuBox.EMoveType.wkSbMvNone)
                    If Not CalcedBoxes.ContainsKey(box.Key) Then
                        CalcedBoxes.Add(box.Key, box)
                        CalcedBoxes(box.Key).AddEntry(New Entry(348, ProgrammID))
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

        Return CalcedBoxes
    End Function

    ''' <summary>
    ''' Fills _FoundBoxes for one move type. wkSbMvNone computes boxes from hardware, other move
    ''' types enumerate the driver's subsystems and boxes, and a simulated dongle replaces both.
    ''' Errors are swallowed, so the result only says whether any box is known.
    ''' </summary>
    Private Function LookUpConnectedBoxes(MoveType As WibuBox.EMoveType,
                                          Optional blnClear As Boolean = True) As Boolean
        Dim iErrorCounter As Integer

        Try
            If blnClear Then
                _FoundBoxes.Clear()
            End If

            ' The dongle modes need the driver object. Without it nothing is searched, and a
            ' cleared list stays empty.
            If (_UserMode = EUserMode.Network) OrElse (_UserMode = EUserMode.Workstation) Then
                If _WibuKey Is Nothing Then
                    Return False
                End If
            End If

            If Not _blnSimulateDongle Then
                Dim Box As WibuBox

                Select Case MoveType
                    Case WibuBox.EMoveType.wkSbMvNone
                        _FoundBoxes = GetCalcedBoxes(_intProgrammID, _UserMode, _strVolumeSerialNumber)
                    Case Else
                        With _WibuKey
                            .DialogOptions = 0
                            .WkBoxSimUsed = False

                            ' Restricts the enumeration to the requested move type, local or all,
                            ' and starts at the first subsystem.
                            .UsedSubsystem.MoveType = MoveType
                            .UsedSubsystem.MoveFirst()

                            Do Until .UsedSubsystem.EOF
                                .UsedBoxEntry.MoveFirst()

                                Do Until .UsedBoxEntry.EOF
                                    With .UsedWibuBox
                                        Box = New WibuBox(.SerialText, .SerialHigh, .SerialLow, _WibuKey.UsedSubsystem.ServerName, _WibuKey.UsedSubsystem.Type,
                                                          MoveType)
                                    End With

                                    If Not _FoundBoxes.ContainsKey(Box.Key) Then
                                        _FoundBoxes.Add(Box.Key, Box)
                                    End If

                                    ' Each entry adds its firm and user codes to the box, so
                                    ' Box.Valid can check for this program's codes later. The same
                                    ' box seen on two subsystems is stored once but gets both sets
                                    ' of entries.
                                    _FoundBoxes.Item(Box.Key).AddEntry(New Entry(.UsedBoxEntry.FirmCode, .UsedBoxEntry.UserCode))

                                    .UsedBoxEntry.MoveNext()
                                Loop

                                ' With drivers below version 410, counting stops the walk after
                                ' the third subsystem.
                                If .ComDriverVersion < 410 Then
                                    iErrorCounter += 1

                                    If iErrorCounter > 2 Then
                                        Exit Do
                                    End If
                                End If

                                .UsedSubsystem.MoveNext()

                            Loop

                            ' Releases the driver's lookups when the walk ends.
                            .PurgeAll()
                        End With

                End Select
            Else
                ' The simulated box gets this program's user code, so Valid accepts it just like a
                ' real dongle.
                _FoundBoxes.Add(_SimulatedDongle.Key, _SimulatedDongle)
                _FoundBoxes.Item(_SimulatedDongle.Key).AddEntry(New Entry(348, _intProgrammID))
            End If
        Catch ex As Exception
        End Try

        Return _FoundBoxes.Count > 0
    End Function

    ''' <summary>
    ''' Prepares a simulated box keyed "high-low". From then on LookUpConnectedBoxes returns only
    ''' that box. The given serial number is stored but not used in the shown code.
    ''' </summary>
    Function SimulateDongle(Seriennummer As String,
                            SerialHigh As Integer,
                            SerialLow As Integer,
                            SubsystemType As WibuBox.ESubsystemType,
                            MoveType As WibuBox.EMoveType) As Boolean
        Try
            _strSimulatedSeriennummer = Seriennummer
            _SimulatedDongle = New WibuBox($"{SerialHigh}-{SerialLow}",
                                           SerialHigh,
                                           SerialLow,
                                           "Local",
                                           SubsystemType,
                                           MoveType)

            _blnSimulateDongle = True
        Catch
            _blnSimulateDongle = False
        End Try

        Return _blnSimulateDongle
    End Function

    ''' <summary>
    ''' Shows the licensing form on the tab that matches w's state, or returns without showing it
    ''' when an active licence needs no attention. With no w, the activation tab is shown.
    ''' </summary>
    Public Shared Sub ShowActivation(Database As DatenbankOleDb,
                                     ByRef Parent As Form,
                                     showProtectionMode As ShowProtection,
                                     programId As Integer,
                                     lizenzDbPfad As String,
                                     lizenzStrukturVersion As Integer,
                                     settingsProvider As IProtectionSettingsProvider,
                                     daysUntilInfo As Integer,
                                     daysUntilWarning As Integer)
        If showProtectionMode = ShowProtection.ForceShowing AndAlso w?.ProgrammModus <> EProgrammModus.LizenzNichtAbgelaufen Then
            showProtectionMode = ShowProtection.ForceShowing
        End If

        Using f As New FLizenzsierung(Database, showProtectionMode = ShowProtection.ForceShowing, programId, lizenzDbPfad, lizenzStrukturVersion, daysUntilInfo, daysUntilWarning, settingsProvider)
            If Not w Is Nothing Then
                ' Every state without a usable activation opens the serial tab. An expired licence
                ' opens the activation tab.
                Select Case w.ProgrammModus
                    Case EProgrammModus.DemoKeineSeriennummer, EProgrammModus.FalscheSeriennummerPrüfnummerOderAufbau,
                         EProgrammModus.FalscheSeriennummerFalschesProdukt, EProgrammModus.FalscheSeriennummerFalscheVersion,
                         EProgrammModus.KeineWibuBox, EProgrammModus.NichtAktiviert, EProgrammModus.AktiviertKeinLizenzEintrag
                        f.TabMain.SelectedTab = f.tabSerial.Tab
                    Case EProgrammModus.LizenzAbgelaufen
                        f.TabMain.SelectedTab = f.tabActivation.Tab
                    Case EProgrammModus.LizenzNichtAbgelaufen
                        ' An active licence with 20 days left and daysUntilInfo 30 counts as close
                        ' to expiry and opens the activation tab, unless the mode suppresses
                        ' information. With more days left, only ForceShowing opens the module
                        ' tab.
                        If True = (w.AktivierungscodeAblauf.Subtract(DateTime.Now).TotalDays <= daysUntilInfo) Then
                            If showProtectionMode = ShowProtection.DontShowOnInfo Or showProtectionMode = ShowProtection.DontShowOnInfoAndWarnings Then
                                Return
                            End If
                            f.TabMain.SelectedTab = f.tabActivation.Tab
                        Else
                            If showProtectionMode <> ShowProtection.ForceShowing Then
                                Return
                            End If
                            f.TabMain.SelectedTab = f.tabModule.Tab
                        End If
                End Select
            Else
                f.TabMain.SelectedTab = f.tabActivation.Tab
            End If

            ' The third tab is always hidden, whatever tab was selected.
            f.TabMain.Tabs(2).Visible = False

            If Not Parent Is Nothing Then
                f.StartPosition = FormStartPosition.CenterParent
                ' The position is set by hand, from the parent's bounds, before the dialog opens.
                CenterFormInParent(f, Parent)
                f.ShowDialog(Parent)
            Else
                f.StartPosition = FormStartPosition.CenterScreen
                f.ShowDialog()
            End If
        End Using

        ' Lets pending window messages run once the modal form has closed.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Liest die Lizenzinformationen aus der aktualisierten Lizenzdatei neu ein
    ''' </summary>
    Public Shared Function InstallNewVersion(ProgID As Integer,
                                             settingsProvider As IProtectionSettingsProvider,
                                             Optional ByRef LizenzUpdateStatus As ELizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted,
                                             Optional ByRef CheckState As ECheckState = ECheckState.OK) As Boolean
        Return InstallNewVersion(ProgID, Nothing, settingsProvider, LizenzUpdateStatus, CheckState)
    End Function

    ''' <summary>
    ''' Loads a refreshed licence file into a new instance, restores it with the current w's serial
    ''' and boxes, and makes it the new w when it reaches Success. The status becomes ExecutedAndOK
    ''' on success, WaitingForApplicationRestart when the new data could not be used, and Failed
    ''' only when the outer block throws.
    ''' </summary>
    Public Shared Function InstallNewVersion(ProgID As Integer,
                                             Splash As Splash,
                                             settingsProvider As IProtectionSettingsProvider,
                                             Optional ByRef LizenzUpdateStatus As ELizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted,
                                             Optional ByRef CheckState As ECheckState = ECheckState.OK) As Boolean
        Static InstallNewVersionRuutine As Boolean
        Dim Result As Boolean

        ' The static flag blocks re-entry, for example from DoEvents during the restore. A nested
        ' call returns True without doing anything.
        If InstallNewVersionRuutine Then Return True
        InstallNewVersionRuutine = True

        Try
            Result = False

            If New Datenbanken.DatenbankOleDb().InitDatabase(My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz"), "Lorvator", "<LizenzDbPasswort>", True, False) Then
                Dim NewProtection As Protection = Nothing

                Try
                    ' The version is built from major and minor without a separator, so 3.5 gives
                    ' 35 and 3.12 gives 312, matching the version digits in serial numbers.
                    NewProtection = New Protection(ProgID,
                                                   CInt(String.Format("{0}{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)),
                                                   My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz"),
                                                   LizenzUpdateStatus,
                                                   Splash,
                                                   settingsProvider)

                    Result = (NewProtection IsNot Nothing)
                    Dim ActBox As WibuBox = Nothing
                    ' Reuses the current w's active box and found boxes, so Restore skips
                    ' enumerating the dongles. This requires w to be set.
                    w.GetActiveBox(ActBox)

                    Result = Result And
                             (NewProtection.Restore(w.Seriennummer,
                                                    CheckState,
                                                    w.GetFoundBoxes,
                                                    ActBox) = RestoreResultEnum.Success)

                    ' The old w stays in place unless the restore succeeded. UpdateTimeOnce stops
                    ' the timer from starting another refresh.
                    If Result Then
                        w = NewProtection
                        UpdateTimeOnce = True
                    End If
                Catch
                End Try
            End If

            LizenzUpdateStatus = If(Result, ELizenzUpdateStatus.ExecutedAndOK, ELizenzUpdateStatus.WaitingForApplicationRestart)
        Catch ex As Exception
            LizenzUpdateStatus = ELizenzUpdateStatus.Failed
        Finally
            ' Clears the re-entry flag on every path.
            InstallNewVersionRuutine = False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Centers with integer rounding: a parent at Left 100 and 800 wide with a 400-wide form gives
    ''' Left 100 + (800 - 400) / 2 = 300.
    ''' </summary>
    Private Shared Sub CenterFormInParent(FormToCenter As Form,
                                          ParentForm As Form)
        FormToCenter.Location = New Point(CInt(ParentForm.Left + (ParentForm.Width - FormToCenter.Width) / 2),
                                          CInt(ParentForm.Top + (ParentForm.Height - FormToCenter.Height) / 2))

    End Sub

    ''' <summary>
    ''' Worker thread for the automatic refresh. The argument array can hold up to three flags, for
    ''' advanced, download and showMessage, and missing ones keep their defaults. The result array
    ''' returns the shared status and the two flags to RunWorkerCompleted.
    ''' </summary>
    Private Sub _UpdateBackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles _UpdateBackgroundWorker.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim advanced = True
        Dim downloadIf = True
        Dim showMessage = False
        Dim Parameter As Boolean() = CType(e.Argument, Boolean())
        Dim LastException As Exception = Nothing

        Try
            If Parameter.GetUpperBound(0) >= 0 Then
                advanced = Parameter(0)
            End If

            If Parameter.GetUpperBound(0) >= 1 Then
                downloadIf = Parameter(1)
            End If

            If Parameter.GetUpperBound(0) >= 2 Then
                showMessage = Parameter(2)
            End If


            ' Runs when asked to show messages, or when the user code expires within the lead
            ' days. With the default 14 days and an expiry 10 days away, today + 14 lies past the
            ' expiry and the refresh runs.
            If (showMessage Or (Now.Date.AddDays(TageVorLizenzZwangsupdate) > w.NutzercodeAblauf.Date)) Then
                Dim advance As Boolean = True
                Dim domain As String = My.Settings.LicenseServer
                Dim GLSysUseLizAddress As String = String.Empty
                Dim URL As String = $"http://{domain}/download/files/GLSysUse.Liz"
                Dim DownLoadTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\Downloads\GLSysUse.liz")
                Dim CopyTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz")

                worker.ReportProgress(0, "Gestartet...")
                worker.ReportProgress(0, "Informationen werden heruntergeladen...")

                ' The arguments land in RunLizenzRefresh as Autostart, UsePing and Silent, in that
                ' order. A False result rethrows the refresh's own exception when there is one.
                If Not RunLizenzRefresh(advance, advanced, downloadIf, URL, DownLoadTo, CopyTo, GLSysUseLizAddress, EExitIf.Success, LastException) Then
                    Throw If(LastException, New Exception("Unbekannter Fehler beim Download"))
                End If

                worker.ReportProgress(0, "Informationen werden heruntergeladen... OK")

            End If

        Catch ex As Exception
            ' A failure sets the shared status to Failed, which makes RunWorkerCompleted skip the
            ' installation.
            LastException = ex
            _LizenzUpdateStatus = ELizenzUpdateStatus.Failed
            worker.ReportProgress(0, "Informationen werden heruntergeladen... Fehler: " & LastException.Message)
        End Try

        e.Result = New Object() {_LizenzUpdateStatus, downloadIf, showMessage}
    End Sub

    Delegate Sub SetControlTextDelegate(Text As String)

    ''' <summary>
    ''' When the calling thread is not the control's thread, the method sends itself through the
    ''' parent control's Invoke so the text is set on the UI thread.
    ''' </summary>
    Private Sub SetControlText(text As String)
        If (Not _UpdateBackgroundWorkerControlWithTextProperty Is Nothing) Then
            If _UpdateBackgroundWorkerControlWithTextProperty.InvokeRequired Then
                Dim d As New SetControlTextDelegate(AddressOf SetControlText)
                _UpdateBackgroundWorkerControlWithTextProperty.Parent.Invoke(d, New Object() {text})
            End If
        Else
            _UpdateBackgroundWorkerControlWithTextProperty.Text = text
        End If
    End Sub

    ''' <summary>
    ''' Shows progress in the status label and the text control when they are set. On Error Resume
    ''' Next ignores display errors. DoEvents repaints at once.
    ''' </summary>
    Private Sub ShowUpdateBackgroundWorkerMessage(UserState As Object)
        On Error Resume Next

        If Not (_UpdateBackgroundWorkerToolStripStatusLabel Is Nothing) Then
            _UpdateBackgroundWorkerToolStripStatusLabel.Text = UserState.ToString
        End If

        If (Not (_UpdateBackgroundWorkerControlWithTextProperty Is Nothing)) Then
            SetControlText(UserState.ToString)
        End If

        Application.DoEvents()

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Any progress report marks the update as running, for all instances, since the status is
    ''' shared.
    ''' </summary>
    Private Sub _UpdateBackgroundWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles _UpdateBackgroundWorker.ProgressChanged
        LizenzUpdateStatus = ELizenzUpdateStatus.Executing
        ShowUpdateBackgroundWorkerMessage(e.UserState)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Unless the worker failed, it installs the downloaded file through
    ''' InstallNewVersion and stores the resulting status in w and in the settings. The status label
    ''' is released in every case.
    ''' </summary>
    Private Sub _UpdateBackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _UpdateBackgroundWorker.RunWorkerCompleted
        Dim Result() = CType(e.Result, Object())

        If LizenzUpdateStatus <> ELizenzUpdateStatus.Failed Then
            ShowUpdateBackgroundWorkerMessage("Installiere neue Version...")
            InstallNewVersion(w.ProgrammID, _settingsProvider, LizenzUpdateStatus)

            If LizenzUpdateStatus <> ELizenzUpdateStatus.Failed Then
                ShowUpdateBackgroundWorkerMessage("Installiere neue Version... " & LizenzUpdateStatusToString(LizenzUpdateStatus))
            End If

            If Not w Is Nothing Then
                w.LizenzUpdateStatus = LizenzUpdateStatus
            End If

            _settingsProvider.LizenzUpdateStatus = LizenzUpdateStatus
            _settingsProvider.Save()
        End If

        _UpdateBackgroundWorkerToolStripStatusLabel = Nothing
    End Sub

    ''' <summary>
    ''' Runs the licence refresh window modally. The window calls OnSuccess after a successful
    ''' download. The status is set to NotExecuted when the dialog closes, which also ends the
    ''' waiting loop in TestLizenzdatenbank.
    ''' </summary>
    Public Sub ManualLizenzUpdate(UsePing As Boolean,
                                  Silent As Boolean,
                                  ForceUpdate As Boolean,
                                  ToolStripStatusLabel As ToolStripStatusLabel,
                                  ControlWithTextProperty As Control)
        Dim Advanced As Boolean = True

        Dim Domain As String = My.Settings.LicenseServer
        Dim GLSysUseLizAddress As String = String.Empty
        Dim URL As String = $"http://{Domain}/download/files/GLSysUse.Liz"
        Dim DownLoadTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\Downloads\GLSysUse.liz")
        Dim CopyTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz")
        Dim Timeout As Integer = 1000
        Dim Exit_If As New LizenzRefreshWindow.EExitIf
        Exit_If = LizenzRefreshWindow.EExitIf.Always

        Dim f As New LizenzRefreshWindow(URL, UsePing, Domain, Timeout, DownLoadTo, CopyTo, Advanced, Silent, Exit_If,
                                         My.Application.Info.AssemblyName, True, String.Empty, AddressOf OnSuccess, Nothing, Nothing)
        f.Dock = DockStyle.Fill
        f.StartPosition = FormStartPosition.CenterScreen
        f.ShowDialog()

        LizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted
    End Sub

    ''' <summary>
    ''' Same refresh window without a success callback, for callers that have no instance and do not
    ''' track the status.
    ''' </summary>
    Public Shared Sub ManualLizenzUpdate(UsePing As Boolean, Silent As Boolean, ForceUpdate As Boolean)
        Dim Advanced As Boolean = True

        Dim Domain As String = My.Settings.LicenseServer
        Dim GLSysUseLizAddress As String = String.Empty
        Dim URL As String = $"http://{Domain}/download/files/GLSysUse.Liz"
        Dim DownLoadTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\Downloads\GLSysUse.liz")
        Dim CopyTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz")
        Dim Timeout As Integer = 1000
        Dim Exit_If As New LizenzRefreshWindow.EExitIf
        Exit_If = LizenzRefreshWindow.EExitIf.Always

        Dim f As New LizenzRefreshWindow(URL,
                                         UsePing,
                                         Domain,
                                         Timeout, DownLoadTo,
                                         CopyTo,
                                         Advanced,
                                         Silent, Exit_If, My.Application.Info.AssemblyName, True, String.Empty, Nothing, Nothing, Nothing)
        f.Dock = DockStyle.Fill
        f.StartPosition = FormStartPosition.CenterScreen
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same as the shared overload but passes folder credentials to the window.
    ''' </summary>
    Public Shared Sub ManualLizenzUpdate(UsePing As Boolean,
                                         Silent As Boolean,
                                         ForceUpdate As Boolean,
                                         FolderUser As String,
                                         FolderPassword As String)
        Dim Advanced As Boolean = True

        Dim Domain As String = My.Settings.LicenseServer
        Dim GLSysUseLizAddress As String = String.Empty
        Dim URL As String = $"http://{Domain}/download/files/GLSysUse.Liz"
        Dim DownLoadTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\Downloads\GLSysUse.liz")
        Dim CopyTo As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\GLSysUse.liz")
        Dim Timeout As Integer = 1000
        Dim Exit_If As New LizenzRefreshWindow.EExitIf
        Exit_If = LizenzRefreshWindow.EExitIf.Always

        Dim f As New LizenzRefreshWindow(URL,
                                         UsePing,
                                         Domain,
                                         Timeout, DownLoadTo,
                                         CopyTo,
                                         Advanced,
                                         Silent, Exit_If, My.Application.Info.AssemblyName, True, String.Empty, Nothing, FolderUser, FolderPassword)
        f.Dock = DockStyle.Fill
        f.StartPosition = FormStartPosition.CenterScreen
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Callback from the refresh window. It marks the update as running, and ManualLizenzUpdate
    ''' sets the status to NotExecuted again once the dialog closes.
    ''' </summary>
    Private Sub OnSuccess()
        LizenzUpdateStatus = ELizenzUpdateStatus.Executing
    End Sub

    Public Shared Property UpdateTimeOnce As Boolean
        Get
            Return _blnUpdateTimeOnce
        End Get
        Set(value As Boolean)
            _blnUpdateTimeOnce = value
        End Set
    End Property

    ''' <summary>
    ''' One-shot start of the background refresh with advanced False and download True. The timer is
    ''' disposed after the first start, and UpdateTimeOnce is set even when starting throws, so no
    ''' later tick tries again.
    ''' </summary>
    Private Sub mUpdateTimer_Tick(sender As Object, e As EventArgs) Handles _UpdateTimer.Tick
        If Not UpdateTimeOnce Then
            If Not _UpdateBackgroundWorker.IsBusy Then
                Try
                    _UpdateBackgroundWorker.WorkerReportsProgress = True
                    _UpdateBackgroundWorker.RunWorkerAsync(New Boolean() {False, True})

                    _UpdateTimer.Stop()
                    _UpdateTimer.Enabled = False
                    _UpdateTimer.Dispose()
                    _UpdateTimer = Nothing

                    UpdateTimeOnce = True
                Finally
                    UpdateTimeOnce = True
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' The minute tick starts the offset query in the background so the UI thread does not wait for
    ''' the time server.
    ''' </summary>
    Private Sub mClockTimer_Tick(sender As Object, e As EventArgs) Handles _ClockTimer.Tick
        If Not _ClockBackgroundWorker.IsBusy Then
            _ClockBackgroundWorker.RunWorkerAsync()
        End If
    End Sub


    ''' <summary>
    ''' Runs on the worker thread and replaces the offset that Now reads on the UI thread.
    ''' </summary>
    Private Sub mClockBackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles _ClockBackgroundWorker.DoWork
        _tsTimespan = DayTime.GetTime.ToLocalTime - DateTime.Now
    End Sub

    ''' <summary>
    ''' Searches for a serial that passes the check for this program in HKLM, then HKCU, then the
    ''' settings provider, then the ini file. A serial found in the settings or the ini file is
    ''' written to the hive chosen by updateInHKLM, and one found in HKCU is copied to HKLM when
    ''' updateInHKLM is set. With no valid serial, serialNumber becomes empty and the result is
    ''' False.
    ''' </summary>
    Public Shared Function GetSeriennummer(info As ApplicationServices.AssemblyInfo,
                                           programmID As Integer,
                                           updateInHKLM As Boolean,
                                           settingsProvider As IProtectionSettingsProvider,
                                           ByRef serialNumber As String,
                                           ByRef serialNumberSource As SerialNumberSource) As Boolean
        serialNumberSource = SerialNumberSource.None
        Dim prts = GetPossibleRegistryKeys(info)

        If Not prts Is Nothing Then
            GetSeriennummer = False

            For Each prt In prts
                Try
                    Using registryKey As Microsoft.Win32.RegistryKey = RegistryTools.RegistryKey.OpenCreateSubKey(prt.RegistryHive, prt.RegistryKey, String.Empty, False, False)
                        If registryKey Is Nothing Then
                            Continue For
                        End If

                        ' A missing value makes ToString throw. The Catch skips this hive and
                        ' tries the next one.
                        serialNumber = registryKey.GetValue(prt.Value).ToString

                        ' The check flag is derived from the serial itself and the version from
                        ' the application version, so 3.5 checks version 35.
                        GetSeriennummer = CheckSeriennummer(serialNumber, programmID, CInt(String.Format("{0}{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)), serialNumber.EndsWith("007"))

                        registryKey.Close()
                    End Using
                Catch ex As Exception
                End Try

                ' The first valid hive wins and records its source.
                If GetSeriennummer Then
                    Select Case prt.RegistryHive
                        Case RegistryHive.CurrentUser
                            serialNumberSource = SerialNumberSource.CurrentUser
                        Case RegistryHive.LocalMachine
                            serialNumberSource = SerialNumberSource.LocalMachine
                        Case Else
                            serialNumberSource = SerialNumberSource.Other
                    End Select

                    Exit For
                End If
            Next
        End If

        ' The settings provider's serial is the first fallback, and it counts as Other.
        If GetSeriennummer = False Then
            Try
                serialNumber = settingsProvider.Seriennummer
                GetSeriennummer = CheckSeriennummer(serialNumber, programmID, CInt(String.Format("{0}{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)), serialNumber.EndsWith("007"))
            Catch
                GetSeriennummer = False
            End Try

            If GetSeriennummer = True Then
                serialNumberSource = SerialNumberSource.Other
            End If
        End If

        If GetSeriennummer = False Then
            Try
                Dim SchnittstellenIniPath As String = My.Computer.FileSystem.CombinePath(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator\Seriennummern.ini")

                If My.Computer.FileSystem.FileExists(SchnittstellenIniPath) Then
                    Dim INI As New IniFile(SchnittstellenIniPath)

                    ' The ini section named after the program ID holds a count in "Anzahl" and
                    ' keys Seriennummer1 up to that count. The first valid one is used.
                    For SerialNumberIndex As Integer = 1 To CInt(INI.GetValue(programmID.ToString, "Anzahl", False, "0"))
                        serialNumber = INI.GetValue(programmID.ToString, $"Seriennummer{SerialNumberIndex}", False, String.Empty)

                        Try
                            GetSeriennummer = CheckSeriennummer(serialNumber, programmID, CInt(String.Format("{0}{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)), serialNumber.EndsWith("007"))

                            If GetSeriennummer = True Then
                                Exit For
                            End If
                        Catch
                            GetSeriennummer = False
                        End Try
                    Next

                End If
            Catch
                GetSeriennummer = False
            End Try

            If GetSeriennummer = True Then
                serialNumberSource = SerialNumberSource.Other
            End If
        End If

        ' A serial from Other is copied into the registry so later starts find it there. The
        ' source changes only when that write succeeds.
        If GetSeriennummer = True Then
            If serialNumberSource = SerialNumberSource.Other Then
                If SetSeriennummer(info, serialNumber, If(updateInHKLM, SerialNumberSource.LocalMachine, SerialNumberSource.CurrentUser), settingsProvider) Then
                    serialNumberSource = If(updateInHKLM, SerialNumberSource.LocalMachine, SerialNumberSource.CurrentUser)
                End If
            ElseIf serialNumberSource = SerialNumberSource.CurrentUser Then
                If updateInHKLM Then
                    If SetSeriennummer(info, serialNumber, SerialNumberSource.LocalMachine, settingsProvider) Then
                        serialNumberSource = SerialNumberSource.LocalMachine
                    End If
                End If
            End If
        Else
            serialNumber = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Starts the refresh program from the vendor folder under Program Files with switches built
    ''' from the arguments. When the program is missing it returns True without doing anything, and
    ''' only a thrown error returns False.
    ''' </summary>
    Private Shared Function RunLizenzRefresh(Autostart As Boolean,
                                             UsePing As Boolean,
                                             Silent As Boolean,
                                             URL As String,
                                             DownLoadTo As String,
                                             CopyTo As String,
                                             RestartApplicationAfterTermination As String,
                                             [Exit] As EExitIf,
                                             ByRef Exception As Exception) As Boolean
        Try
            With My.Computer.FileSystem
                Dim PATH As String

                PATH = .CombinePath(.SpecialDirectories.ProgramFiles, "Lorvator\LizenzRefresh.exe")

                If .FileExists(PATH) Then
                    Dim Parameter As String = String.Empty

                    ' With Autostart, UsePing, a URL and the Success exit, the switches read
                    ' "/AUTO /PING /URL:... /DOWNLOADTO:... /COPYTO:... /EXIT:SUCCESS". Every
                    ' value is trimmed but not quoted, and Shell waits up to 60000 ms for the
                    ' program.
                    If Autostart Then Parameter &= "/AUTO "
                    If UsePing Then Parameter &= "/PING "
                    If Silent Then Parameter &= "/SILENT "
                    If Not String.IsNullOrEmpty(URL) Then Parameter &= String.Format("/URL:{0} ", URL.Trim)
                    If Not String.IsNullOrEmpty(DownLoadTo) Then Parameter &= String.Format("/DOWNLOADTO:{0} ", DownLoadTo.Trim)
                    If Not String.IsNullOrEmpty(CopyTo) Then Parameter &= String.Format("/COPYTO:{0} ", CopyTo.Trim)
                    If Not String.IsNullOrEmpty(RestartApplicationAfterTermination) Then Parameter &= String.Format("/RESTART:{0} ", RestartApplicationAfterTermination.Trim)

                    Select Case [Exit]
                        Case EExitIf.Never
                            Parameter &= "/EXIT:NEVER"
                        Case EExitIf.Success
                            Parameter &= "/EXIT:SUCCESS"
                        Case EExitIf.Failure
                            Parameter &= "/EXIT:FAILURE"
                        Case EExitIf.Always
                            Parameter &= "/EXIT:ALWAYS"
                        Case Else
                            Parameter &= "/EXIT:ALWAYS"
                    End Select

                    'Datei im Programm-Ordner ausführen!
                    Shell($"""{PATH}"" {Parameter}", AppWinStyle.NormalFocus, True, 60000)
                End If
            End With

            Return True
        Catch ex As Exception
            Exception = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Startup sequence: it creates w on the licence database, checks that the database is not
    ''' older than the recorded version and has the expected structure, finds the serial, and runs
    ''' Restore. It decides which failures still let the program start, for example when no serial
    ''' exists at all. It returns Success when the database cannot be opened even on a second
    ''' attempt.
    ''' </summary>
    Public Shared Function RestoreProtection(PathToLizenzDB As String,
                                              ActDBLizenzStrukturVersion As Integer,
                                              intProgID As Integer,
                                              MySplash As Splash,
                                              ByRef LizenzUpdateStatus As ELizenzUpdateStatus,
                                              simulateDongle As Boolean,
                                              simulatedSerialNumber As String,
                                              SimulatedDongle As WibuBox,
                                              updateInHKLM As Boolean,
                                              settingsProvider As IProtectionSettingsProvider) As RestoreResultEnum
        Dim Lizenz As New DatenbankOleDb

        If Not Lizenz.InitDatabase(PathToLizenzDB, "Lorvator", "<LizenzDbPasswort>", True, False) Then
            If Not Lizenz.InitDatabase(PathToLizenzDB, "Lorvator", "<LizenzDbPasswort>", True, False) Then
                Return RestoreResultEnum.Success
            End If
        End If

        Try
            ' A failing constructor leaves w as it was, and the Select below tests for Nothing.
            w = New Protection(intProgID,
                               CInt(String.Format("{0}{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)),
                               PathToLizenzDB,
                               LizenzUpdateStatus,
                               MySplash,
                               settingsProvider)
        Catch
        End Try

        ' Select Case True runs only the first matching case. With simulation on, the version and
        ' structure checks below are skipped.
        Select Case True
            Case simulateDongle = True
                w.SimulateDongle(simulatedSerialNumber,
                                 SimulatedDongle.SerialHigh, SimulatedDongle.SerialLow,
                                 WibuBox.ESubsystemType.wkSbLocal, CType(SimulatedDongle.MoveType, WibuBox.EMoveType))

            Case w Is Nothing
                If Not MySplash Is Nothing Then
                    MySplash.CloseMe()

                    Do While MySplash.Visible
                        Application.DoEvents()
                    Loop
                End If

                MessageBox.Show($"Das Programm ist nicht ordentlich installiert!{Environment.NewLine}Bitte installieren Sie es erneut.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return RestoreResultEnum.Failed
            ' A database whose LizVer is below the recorded version points to an older copied
            ' file, so the user is asked to refresh it.
            Case (w.LizenzDBVersion < settingsProvider.LizenzDbVersion)
                If Not MySplash Is Nothing Then
                    MySplash.CloseMe()

                    Do While MySplash.Visible
                        Application.DoEvents()
                    Loop
                End If

                MessageBox.Show("Bitte führen Sie eine Aktualisierung der Lizenzdatei aus.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Return RestoreResultEnum.Failed

            ' The structure version must equal exactly the one the caller expects.
            Case (w.LizenzDBStrukturVersion <> ActDBLizenzStrukturVersion)
                If Not MySplash Is Nothing Then
                    MySplash.CloseMe()

                    Do While MySplash.Visible
                        Application.DoEvents()
                    Loop
                End If

                MessageBox.Show($"Inkompatible Systemdatei Version {w.LizenzDBStrukturVersion} wurde entdeckt! Bitte installieren Sie ein Update.", My.Application.Info.AssemblyName,
                                MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return RestoreResultEnum.Failed

            ' Records this database's version, so a later start can spot an older copy.
            Case Else
                settingsProvider.LizenzDbVersion = w.LizenzDBVersion
                settingsProvider.Save()
        End Select

        Dim ser As String = String.Empty
        Dim serialNumberSource As SerialNumberSource

        GetSeriennummer(My.Application.Info, intProgID, updateInHKLM, settingsProvider, ser, serialNumberSource)
        ' With simulation on, Restore validates the simulated serial instead of the one found in
        ' the registry, while the stored serial and customer number below still come from the
        ' registry.
        Dim WKSeriennummer As String = If(simulateDongle, simulatedSerialNumber, ser)
        Dim splitted() As String

        ' Presets the customer number and the serial before Restore, so they are known even when
        ' Restore fails early.
        If Not String.IsNullOrWhiteSpace(ser) Then
            splitted = ser.Split("-"c)

            If splitted.Length > 1 Then
                w._intKundennummer = CInt(splitted(1))
            End If

            w._Seriennummer = ser
        End If

        Dim state As ECheckState
        ' Restore always starts without passed-in boxes here, so it looks for dongles itself.
        Dim result As RestoreResultEnum = w.Restore(WKSeriennummer, state)

        If result = RestoreResultEnum.InstallationFailed Then
            Return result
        End If

        ' No-check licences of programs that use the modules file get their default modules and
        ' limits from that file.
        If w.IsNoCheckLicense AndAlso UseModulesFile(intProgID) Then
            w.ReadModuleUndGrenzenWerteFromFile()
        End If

        ' A failed restore does not stop the program when the data did not come from the licence
        ' database. With no box and no serial at all it starts as a demo, and most other states
        ' also return Success.
        If (result <> RestoreResultEnum.Success AndAlso w.ProtectionSource <> EProtectionSource.psLizenceDB) Then
            Select Case state
                ' Only the case where neither a serial source nor a working serial exists returns
                ' Success right away. Otherwise the case falls through to return result.
                Case ECheckState.NoBox
                    If serialNumberSource = SerialNumberSource.None AndAlso String.IsNullOrWhiteSpace(WKSeriennummer) Then
                        'Keine Seriennummer vorhanden.
                        Return RestoreResultEnum.Success
                    End If
                ' A valid code bound to another dongle. Answering Yes registers the serial again
                ' for the attached dongle and returns the original result, while No ends the start
                ' with Failed.
                Case ECheckState.DifferentBoxKey
                    If (MessageBox.Show("Sie haben ein anderes Dongle aufgesteckt. Wollen Sie dieses registrieren?", My.Application.Info.AssemblyName,
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                        w.SetSerialNumber(ser, serialNumberSource)
                    Else
                        MessageBox.Show(
                            "Entfernen Sie den aktuellen Dongle und stecken Sie den alten auf. Starten Sie danach das Programm erneut.",
                            My.Application.Info.AssemblyName)
                        Return RestoreResultEnum.Failed
                    End If
                Case Else
                    Return RestoreResultEnum.Success
            End Select
        End If

        Return result
    End Function

    Private Shared ReadOnly Property TageVorLizenzZwangsupdate As Integer
        Get
            Return _intTageVorLizenzZwangsupdate
        End Get
    End Property

    ''' <summary>
    ''' Downloads the push document. It sets the forced-update lead days for this program, and
    ''' returns customer entries with a minimum licence version. Failures return Nothing and pass
    ''' the exception out. The KD query is returned unevaluated and runs when the caller enumerates
    ''' it.
    ''' </summary>
    Private Shared Function GetPushXml(ProgrammID As Integer, ByRef Exception As Exception) As IEnumerable(Of PushElement)
        Try
            Dim doc As XDocument

            ' DTD processing is prohibited, so a downloaded document with a DTD fails to load and
            ' ends in the Catch.
            Using reader As XmlReader = XmlReader.Create(New Uri("http://www.lorvator-net.example/download/files/Push.xml").ToString, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit})
                doc = XDocument.Load(reader)
            End Using

            Dim VorlaufInfos = From element
                               In doc.Descendants("Vorlauf")
                               Where CInt(element.Element("ProgID")) = ProgrammID

            Dim Vorlauf As XElement = (From e As XElement In VorlaufInfos Select e).FirstOrDefault

            If Vorlauf IsNot Nothing Then
                ' The first Vorlauf element whose ProgID matches sets the lead days, and with none
                ' the lead becomes 365 days.
                _intTageVorLizenzZwangsupdate = CInt(Vorlauf.Element("Tage"))
            Else
                _intTageVorLizenzZwangsupdate = 365
            End If

            Return From element In doc.Descendants("KD")
                   Select New PushElement With {.Kundennummer = CInt(element.Element("ID").Value), .MinVer = element.Element("MinVer").Value}
        Catch ex As Exception
            Exception = ex
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets ForceUpdate when the push document lists this customer with a minimum version above the
    ''' recorded licence database version. It never clears an existing ForceUpdate. Without a
    ''' document or without a valid serial nothing changes.
    ''' </summary>
    Private Shared Sub TestForForcedPushLicenseUpdate(info As ApplicationServices.AssemblyInfo, ProgID As Integer, updateInHKLM As Boolean, ByRef ForceUpdate As Boolean, ByRef Exception As Exception, ByVal settingsProvider As IProtectionSettingsProvider)
        Dim PushXml As IEnumerable(Of PushElement) = GetPushXml(ProgID, Exception)

        Exception = Nothing

        If Not (PushXml Is Nothing) Then
            Dim strSeriennummer As String = String.Empty
            Dim serialNumberSource As SerialNumberSource

            If GetSeriennummer(info, ProgID, updateInHKLM, settingsProvider, strSeriennummer, serialNumberSource) Then
                Dim seriennummerSplitted As String() = strSeriennummer.Split("-"c)

                ' The customer number is segment 1 of the serial and must be numeric for the
                ' lookup.
                If seriennummerSplitted.Count > 1 AndAlso IsNumeric(seriennummerSplitted(1)) Then
                    Dim OverwriteInfos = From element
                                         In PushXml
                                         Where element.Kundennummer = CInt(seriennummerSplitted(1))

                    Dim OverwrittenInfos = (From e As PushElement In OverwriteInfos Select e).FirstOrDefault

                    ' Requires a matching entry with a MinVer. FirstOrDefault on a Structure gives
                    ' an empty entry when there is no match, so the customer comparison fails.
                    If Not String.IsNullOrEmpty(OverwrittenInfos.MinVer) And OverwrittenInfos.Kundennummer = CInt(seriennummerSplitted(1)) Then
                        ' Datum.ToOADate gives back the number parsed from MinVer. A recorded
                        ' version of 100.0 and a MinVer of "101.5" force the update.
                        Dim MustUpdate As Boolean = settingsProvider.LizenzDbVersion < OverwrittenInfos.Datum.ToOADate
                        ForceUpdate = ForceUpdate Or MustUpdate
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' One KD entry of the push document: a customer number and the minimum licence version as
    ''' text.
    ''' </summary>
    Private Structure PushElement
        Public Kundennummer As Integer
        Public MinVer As String

        ''' <summary>
        ''' Parsed with the invariant culture, so MinVer always uses a decimal point, whatever the
        ''' machine's locale.
        ''' </summary>
        Public ReadOnly Property Datum As DateTime
            Get
                Return DateTime.FromOADate(Double.Parse(MinVer, CultureInfo.InvariantCulture))
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Sets ForceUpdate when an existing licence database cannot be opened or is older than the
    ''' recorded version. It does nothing when an update is already forced or no database exists.
    ''' Errors are passed out through Exception.
    ''' </summary>
    Private Shared Sub TestForOldCopiedLicenseUpdate(TestLizenzdatenbank As Boolean, PathToLizenzDB As String, ByRef ForceUpdate As Boolean, ByRef Exception As Exception, ByVal settingsProvider As IProtectionSettingsProvider)
        Try
            Exception = Nothing

            If (Not ForceUpdate) And TestLizenzdatenbank Then
                Dim Lizenz As DatenbankOleDb = New Datenbanken.DatenbankOleDb

                If Lizenz.InitDatabase(PathToLizenzDB, "Lorvator", "<LizenzDbPasswort>", True, False) Then
                    Dim dblLizenzDBVersion As Double = GetLizenzDBVersion(Lizenz)

                    If dblLizenzDBVersion < settingsProvider.LizenzDbVersion Then
                        ForceUpdate = True
                    End If
                Else
                    ForceUpdate = True
                End If
            End If
        Catch ex As Exception
            Exception = ex
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure a licence database exists. If it is missing, or if the push or age checks force
    ''' it, the database is downloaded with the refresh window, and as a last resort the user can
    ''' pick a file. It returns whether the database file exists afterwards.
    ''' </summary>
    Public Shared Function TestLizenzdatenbank(info As ApplicationServices.AssemblyInfo,
                                               PathToLizenzDB As String,
                                               ProgID As Integer,
                                               updateInHKLM As Boolean,
                                               MySplash As Form,
                                               Silent As Boolean,
                                               ForceUpdate As Boolean,
                                               ByRef LizenzUpdateStatus As ELizenzUpdateStatus,
                                               settingsProvider As IProtectionSettingsProvider) As Boolean
        Dim Exception As Exception = Nothing, lizenzdatenbankVorhanden As Boolean

        Try
            lizenzdatenbankVorhanden = My.Computer.FileSystem.FileExists(PathToLizenzDB)
        Catch ex As Exception
            Exception = ex
            lizenzdatenbankVorhanden = False
        End Try

        ' The push check runs first. The age check is skipped when the push check already forced
        ' an update.
        TestForForcedPushLicenseUpdate(info, ProgID, updateInHKLM, ForceUpdate, Exception, settingsProvider)
        TestForOldCopiedLicenseUpdate(lizenzdatenbankVorhanden, PathToLizenzDB, ForceUpdate, Exception, settingsProvider)

        If (Not lizenzdatenbankVorhanden) Or (ForceUpdate) Then
            Dim LizenzDb As Datenbanken.DatenbankOleDb

            Application.DoEvents()
            LizenzDb = New Datenbanken.DatenbankOleDb

            Try
                ' A temporary w is created to run the refresh window and track its status. The
                ' database may not exist yet at this point.
                w = New Protection(ProgID,
                                CInt(String.Format("{0}{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)),
                                PathToLizenzDB,
                                LizenzUpdateStatus,
                                MySplash,
                                settingsProvider)
            Catch
            End Try

            ' The loop keeps messages flowing until the status leaves Executing.
            ' ManualLizenzUpdate sets NotExecuted after its dialog closes, so the loop normally
            ' ends on its first pass.
            w.LizenzUpdateStatus = ELizenzUpdateStatus.Executing
            w.ManualLizenzUpdate(False,
                                Silent,
                                ForceUpdate,
                                Nothing,
                                If(MySplash Is Nothing, Nothing, DirectCast(MySplash, Splash).lblApplicationStatus))
            Do
                Application.DoEvents()
            Loop While w.LizenzUpdateStatus = ELizenzUpdateStatus.Executing

            ' The temporary instance is dropped, so RestoreProtection creates the real w on the
            ' downloaded file.
            w = Nothing

            Try
                lizenzdatenbankVorhanden = My.Computer.FileSystem.FileExists(PathToLizenzDB)
            Catch
            End Try

            If (Not lizenzdatenbankVorhanden) Then
                If MessageBox.Show("Die Lizenz-Datei konnte weder gefunden noch automatisch aus dem Internet heruntergeladen werden. Wollen Sie angeben, wo die Lizenzdatei zu finden ist?", My.Application.Info.AssemblyName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Using f = New System.Windows.Forms.OpenFileDialog With {
                            .AddExtension = False,
                            .AutoUpgradeEnabled = True,
                            .CheckFileExists = True,
                            .CheckPathExists = True,
                            .DefaultExt = "liz",
                            .DereferenceLinks = False,
                            .FileName = "GLSysUse.liz",
                            .Filter = "*.liz|*.liz",
                            .FilterIndex = 0,
                            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Temp,
                            .Multiselect = False,
                            .ReadOnlyChecked = False,
                            .RestoreDirectory = True,
                            .ShowHelp = False,
                            .ShowReadOnly = False,
                            .SupportMultiDottedExtensions = False,
                            .Title = "Lizenz-Datei suchen",
                            .ValidateNames = True}

                        If f.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                            Try
                                ' The chosen file is moved, not copied, into the licence path. A
                                ' failed move leaves lizenzdatenbankVorhanden False.
                                IO.File.Move(f.FileName, PathToLizenzDB)
                            Catch ex As Exception
                                Exception = ex
                            End Try

                            lizenzdatenbankVorhanden = My.Computer.FileSystem.FileExists(PathToLizenzDB)
                        End If

                    End Using
                End If
            End If

        End If

        Return lizenzdatenbankVorhanden
    End Function

    ''' <summary>
    ''' Called at the next start. A pending WaitingForApplicationRestart installs the downloaded
    ''' file and clears the stored status on success. An ExecutedAndOK result is turned into
    ''' NotExecuted, so the next refresh starts from a clean state.
    ''' </summary>
    Public Shared Function UpdateLizenzdatenbank(intProgrammID As Integer,
                                          LizenzUpdateStatus As ELizenzUpdateStatus,
                                          settingsProvider As IProtectionSettingsProvider) As ELizenzUpdateStatus
        If LizenzUpdateStatus = ELizenzUpdateStatus.WaitingForApplicationRestart Then
            If InstallNewVersion(intProgrammID, settingsProvider, LizenzUpdateStatus) Then
                settingsProvider.LizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted
                settingsProvider.Save()
            End If
        End If

        If LizenzUpdateStatus = ELizenzUpdateStatus.ExecutedAndOK Then
            LizenzUpdateStatus = ELizenzUpdateStatus.NotExecuted
        End If

        Return LizenzUpdateStatus
    End Function

    ''' <summary>
    ''' Owns a process token handle and closes it when disposed or finalized. Zero and -1 count as
    ''' invalid handles.
    ''' </summary>
    Public Class SafeTokenHandle
        Inherits SafeHandleZeroOrMinusOneIsInvalid

        Public Sub New()
            MyBase.New(True)
        End Sub

        ''' <summary>
        ''' Closes the token through the kernel32 CloseHandle declared on Protection.
        ''' </summary>
        Protected Overrides Function ReleaseHandle() As Boolean
            Return CloseHandle(Me.handle)
        End Function
    End Class
End Class
