Imports System.IO
Imports System.Windows.Forms
Imports Licensing
Imports Lorvator.IO
Imports Microsoft.Win32
Imports Registry = Microsoft.Win32.Registry
Imports Xunit

Namespace LicensingTests
    ''' <summary>
    ''' Serial numbers, user codes, activation codes and the program modes that Protection derives
    ''' from them. No valid activation code is made here: every test stays behind that check.
    ''' </summary>
    Public Class ProtectionTests
        ''' <summary>
        ''' ProgId and Version enter every serial number, user code and Protection made in this
        ''' class, so changing one changes every expected value below.
        ''' </summary>
        Private Const ProgId As Integer = 4711
        Private Const Version As Integer = 11

        ''' <summary>The host's settings, kept in memory.</summary>
        Friend Class Settings
            Implements IProtectionSettingsProvider
            ''' <summary>
            ''' Seriennummer and AktivierungAC_Code start as empty strings; the Protection writes
            ''' the accepted serial into Seriennummer and reads the activation code from
            ''' AktivierungAC_Code when a serial is set again.
            ''' </summary>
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
            ''' <summary>
            ''' Save does nothing, so what the Protection writes stays only in this object's
            ''' properties, where the tests read it back.
            ''' </summary>
            Public Sub Save() Implements IProtectionSettingsProvider.Save
            End Sub
        End Class

        Friend Shared Function NewProtection(settings As Settings) As Protection
            ' Every instance uses the same licence file path in the temp folder and the update
            ' status NotExecuted; the settings object passed in is the one the Protection reads
            ' and writes.
            Return New Protection(ProgId, Version, Path.Combine(Path.GetTempPath(), "GLSysUse.liz"), Protection.ELizenzUpdateStatus.NotExecuted, Nothing, settings)
        End Function

        ''' <summary>Runs action while every window it opens (the checks' message boxes) is closed again.</summary>
        Private Shared Sub CloseMessages(action As Action)
            ' The timer first fires after 500 ms and then every 500 ms on a pool thread; each tick
            ' snapshots OpenForms with ToList because closing changes that collection, and
            ' BeginInvoke runs Close on each form's own UI thread. Disposing the timer at End
            ' Using stops the ticks once action has returned.
            Using closer As New Threading.Timer(Sub()
                                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                                        f.BeginInvoke(New Action(AddressOf f.Close))
                                                    Next
                                                End Sub, Nothing, 500, 500)
                action()
            End Using
        End Sub

        <Fact>
        Public Sub SerialNumbersCheckTheirProgramVersionTypeAndCheckDigits()
            Dim workstation As String = Protection.CreateSeriennummer(ProgId, 1234, Protection.NetzVersionEnum.LokalesDongle, Version, False)
            Dim network As String = Protection.CreateSeriennummer(ProgId, 1234, Protection.NetzVersionEnum.NetzDongle, Version, False)
            Dim harddisk As String = Protection.CreateSeriennummer(ProgId, 1234, Protection.NetzVersionEnum.HarddiskDongle, Version, False)

            ' With ProgId 4711, 1234 and Version 11 the third group is (4711 + 3) * (1234 - 17 +
            ' 11) * 11 + 143 + 2 = 4714 * 1228 * 11 + 145 = 63676857, and the fourth group is 2
            ' followed by the version, 211.
            Assert.Equal($"{ProgId}-1234-{(ProgId + 3) * (1234 - 17 + Version) * Version + 143 + 2}-2{Version}-143", workstation)
            ' For a network dongle the first factor grows by 9 and the added digit is 8: 4723 *
            ' 1228 * 11 + 151 = 63798435, fourth group 811; the last group is left unchecked here.
            Assert.StartsWith($"{ProgId}-1234-{(ProgId + 3 + 9) * (1234 - 17 + Version) * Version + 143 + 8}-8{Version}-", network)
            For Each serial In {workstation, network, harddisk}
                ' Each of the three types passes the check against the program and version it was
                ' made for.
                Assert.True(Protection.CheckSeriennummer(serial, ProgId, Version, False))
            Next

            Dim parts As String() = workstation.Split("-"c)
            ' Raising the third group by one breaks its relation to the other groups, so the check
            ' fails.
            parts(2) = (CLng(parts(2)) + 1).ToString
            Assert.False(Protection.CheckSeriennummer(String.Join("-", parts), ProgId, Version, False))
            ' The same serial is refused for another program id and, on the next line, for another
            ' version, since both enter the third group's value.
            Assert.False(Protection.CheckSeriennummer(workstation, ProgId + 1, Version, False))
            Assert.False(Protection.CheckSeriennummer(workstation, ProgId, Version + 1, False))
            ' Changing the type digit from 2 to 3, or the last group from 143 to 144, each makes
            ' the serial fail.
            Assert.False(Protection.CheckSeriennummer(workstation.Replace($"-2{Version}-", $"-3{Version}-"), ProgId, Version, False))
            Assert.False(Protection.CheckSeriennummer(workstation.Replace("-143", "-144"), ProgId, Version, False))
            ' Unbekannt is no serial number type: CreateSeriennummer throws
            ' ArgumentOutOfRangeException instead of returning a string.
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() Protection.CreateSeriennummer(ProgId, 1, Protection.NetzVersionEnum.Unbekannt, Version, False))
        End Sub

        <Fact>
        Public Sub UserCodesCarryTheirDatesAndBelongToOneBox()
            Dim erstellt As New Date(2026, 3, 1), ablauf As New Date(2026, 3, 11)
            ' "123" and "4567" are the two halves of the box number that the checks below take
            ' joined as "123-4567"; creation and expiry lie ten days apart.
            Dim nutzercode As String = Protection.CreateNutzercode(ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123", "4567", erstellt, ablauf, False)

            Assert.StartsWith("NC-4711-1234-", nutzercode)
            ' The code passes only with the program, customer 1234, user mode, version and box it
            ' was made with.
            Assert.True(Protection.CheckNutzercode(nutzercode, False, False, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False))
            ' The boolean after the code chooses which date comes back: True gives the creation
            ' date, False the expiry date, both exactly as given.
            Assert.Equal(erstellt, Protection.GetNutzercodeDatum(nutzercode, True, False, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False))
            Assert.Equal(ablauf, Protection.GetNutzercodeDatum(nutzercode, False, False, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False))

            ' Another box, customer, user mode or a changed check sum: not this user's code.
            Assert.False(Protection.CheckNutzercode(nutzercode, False, False, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4568", False))
            ' With the third argument True the box is not compared, so even "999-9999" passes.
            Assert.True(Protection.CheckNutzercode(nutzercode, False, True, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "999-9999", False))
            Assert.False(Protection.CheckNutzercode(nutzercode, False, False, ProgId, 1235, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False))
            Assert.False(Protection.CheckNutzercode(nutzercode, False, False, ProgId, 1234, Protection.EUserMode.LocalCPU, Version, "123-4567", False))
            Dim parts As String() = nutzercode.Split("-"c)
            ' parts(0) is "NC", parts(1) the program and parts(2) the customer; raising the
            ' following group by one makes the code fail and its date come back as Nothing.
            parts(3) = (CLng(parts(3)) + 1).ToString
            Assert.False(Protection.CheckNutzercode(String.Join("-", parts), False, False, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False))
            Assert.Equal(Nothing, Protection.GetNutzercodeDatum(String.Join("-", parts), False, False, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False))
        End Sub

        <Fact>
        Public Sub ActivationCodesAreRefusedWithTheReason()
            Dim state As Protection.ECheckState
            Dim abgelaufen As Boolean
            ' Made for twenty days ago up to yesterday, so this code has already expired.
            Dim nutzercode As String = Protection.CreateNutzercode(ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123", "4567", Date.Today.AddDays(-20), Date.Today.AddDays(-1), False)
            ' The lambda shares state and abgelaufen with this method, so the values the check
            ' writes into them can be read after each call.
            Dim check = Function(code As String, box As String) Protection.CheckAktivierungscode(code, False, False, abgelaufen, state, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, box, False)

            ' An empty code is refused with NoCode.
            Assert.False(check(String.Empty, "123-4567"))
            Assert.Equal(Protection.ECheckState.NoCode, state)
            ' With its NC prefix the user code is refused as IncorrectCode; only the AC prefix
            ' below gets it as far as the sum.
            Assert.False(check(nutzercode, "123-4567"))
            Assert.Equal(Protection.ECheckState.IncorrectCode, state)

            ' A user code is no activation code: its sum lacks the activation's share, whatever its dates.
            Dim aktivierungscode As String = "AC" & nutzercode.Substring(2)
            Assert.False(check(aktivierungscode, "123-4567"))
            Assert.Equal(Protection.ECheckState.IncorrectCheckSum, state)
            ' The dates are still read from the refused code: abgelaufen is True because the
            ' expiry was yesterday.
            Assert.True(abgelaufen)
            Assert.False(check(aktivierungscode, String.Empty))
            ' An empty box gives NoBox, although the sum is wrong as well.
            Assert.Equal(Protection.ECheckState.NoBox, state)
            Assert.False(check(aktivierungscode, "123-4568"))
            ' A different box gives DifferentBoxKey rather than the sum's state.
            Assert.Equal(Protection.ECheckState.DifferentBoxKey, state)
            Assert.False(check(aktivierungscode.Replace("AC-4711-", "AC-4712-"), "123-4567"))
            ' Replacing the program group gives DifferentProgID.
            Assert.Equal(Protection.ECheckState.DifferentProgID, state)
            ' No date comes back for a code whose sum does not hold.
            Assert.Equal(Nothing, Protection.GetAktivierungscodeDatum(aktivierungscode, ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, "123-4567", False, False, False))
        End Sub

        <Fact>
        Public Sub TheProgramModeFollowsSerialBoxAndUserCode()
            Dim settings As New Settings
            Dim p As Protection = NewProtection(settings)
            ' A fresh Protection over empty settings starts without a serial number, in the demo
            ' mode.
            Assert.Equal(Protection.EProgrammModus.DemoKeineSeriennummer, p.ProgrammModus)

            ' A serial number that is not one: back to the demo, nothing licensed.
            p.SetSerialNumber($"{ProgId}-1234-X-2{Version}-143", Protection.SerialNumberSource.CurrentUser)
            ' The non-numeric third group yields the mode for a wrong check number or structure,
            ' not the plain demo mode.
            Assert.Equal(Protection.EProgrammModus.FalscheSeriennummerPrüfnummerOderAufbau, p.ProgrammModus)
            Assert.False(p.LizenzOK)

            ' A dongle licence, and no dongle attached.
            CloseMessages(Sub() p.SetSerialNumber(Protection.CreateSeriennummer(ProgId, 1234, Protection.NetzVersionEnum.LokalesDongle, Version, False), Protection.SerialNumberSource.CurrentUser))
            Assert.Equal(Protection.EProgrammModus.KeineWibuBox, p.ProgrammModus)
            Assert.False(p.LizenzOK)

            ' A licence bound to this machine's disk: a user code with ten days' grace.
            Dim serial As String = Protection.CreateSeriennummer(ProgId, 1234, Protection.NetzVersionEnum.HarddiskDongle, Version, False)
            ' The disk serial is accepted, and since no activation code is stored yet the mode is
            ' the one inside the grace period.
            Assert.True(p.SetSerialNumber(serial, Protection.SerialNumberSource.CurrentUser))
            Assert.Equal(Protection.EProgrammModus.NichtAktiviertInnerhalbWartezeit, p.ProgrammModus)
            ' LizenzOK holds during the grace period, which ends on today's date plus ten days.
            Assert.True(p.LizenzOK)
            Assert.Equal(Date.Today.AddDays(10), p.NutzercodeAblauf)
            ' The accepted serial has been written into the settings object.
            Assert.Equal(serial, settings.Seriennummer)

            ' The same box's user code from forty days ago: the grace period is over.
            Dim box As WibuBox = Nothing
            ' GetActiveBox returns True and hands out the box the disk licence uses.
            Assert.True(p.GetActiveBox(box))
            Dim dongles = WMI.GetAllManagementObjects(Of Win32_LogicalDisk)().Select(Function(d) Laufwerksnummern.CalcDongleNummer(d))
            ' The boxes found are the distinct non-empty dongle numbers of this machine's drives,
            ' in the order WMI lists the drives.
            Assert.Equal(dongles.Where(Function(n) n <> String.Empty).Distinct, p.GetFoundBoxes.Values.Select(Function(b) b.SerialNumber))
            ' The user code is made for that box, expired thirty days ago, and stored where the
            ' Protection reads the activation code; setting the same serial again makes it read
            ' that code.
            settings.AktivierungAC_Code = Protection.CreateNutzercode(ProgId, 1234, Protection.EUserMode.LocalHardDisk, Version, box, Date.Today.AddDays(-40), Date.Today.AddDays(-30), False)
            p.SetSerialNumber(serial, Protection.SerialNumberSource.CurrentUser)
            Assert.Equal(Protection.EProgrammModus.NichtAktiviertAußerhalbWartezeit, p.ProgrammModus)
            Assert.False(p.LizenzOK)

            ' ResetSerialNumber returns True and puts the Protection back into the demo mode
            ' without a serial number.
            Assert.True(p.ResetSerialNumber(Protection.SerialNumberSource.CurrentUser))
            Assert.Equal(Protection.EProgrammModus.DemoKeineSeriennummer, p.ProgrammModus)
        End Sub

        <Fact>
        Public Sub TheSerialNumberIsFoundInTheRegistryAndElseInTheIniFile()
            Dim info = Global.Licensing.My.MyProject.Application.Info
            ' The version number is major and minor written together: version 1.1 gives "11" and
            ' thus 11.
            Dim version As Integer = CInt($"{info.Version.Major}{info.Version.Minor}")
            Dim keys = Protection.GetPossibleRegistryKeys(info)
            ' Single needs exactly one candidate key in the CurrentUser hive; that key is read
            ' directly below and deleted at the end.
            Dim userKey = keys.Single(Function(k) k.RegistryHive = RegistryHive.CurrentUser)
            Dim serial As String = Protection.CreateSeriennummer(ProgId, 77, Protection.NetzVersionEnum.HarddiskDongle, version, False)
            Dim found As String = Nothing
            Dim source As Protection.SerialNumberSource

            ' The serial is written for the current user; each call gets its own fresh Settings,
            ' so nothing passes between the calls through them.
            Assert.True(Protection.SetSeriennummer(info, serial, Protection.SerialNumberSource.CurrentUser, New Settings))
            Assert.True(Protection.GetSeriennummer(info, ProgId, False, New Settings, found, source))
            Assert.Equal(serial, found)
            Assert.Equal(Protection.SerialNumberSource.CurrentUser, source)

            ' Another program finds none there, but in the INI file, and keeps it for the user.
            Dim other As String = Protection.CreateSeriennummer(ProgId + 1, 78, Protection.NetzVersionEnum.HarddiskDongle, version, False)
            Dim iniPath As String = Path.Combine(SpecialFolders.CommonFolders.CommonAppDataPath(), "Lorvator", "Seriennummern.ini")
            Directory.CreateDirectory(Path.GetDirectoryName(iniPath))
            ' The INI section is named after program id ProgId + 1 and lists two numbered entries:
            ' the first made for ProgId, the second for ProgId + 1.
            File.WriteAllText(iniPath, $"[{ProgId + 1}]{Environment.NewLine}Anzahl=2{Environment.NewLine}Seriennummer1={serial}{Environment.NewLine}Seriennummer2={other}{Environment.NewLine}")
            Try
                Assert.True(Protection.GetSeriennummer(info, ProgId + 1, False, New Settings, found, source))
                ' Of the two entries the one made for ProgId + 1 comes back, and the source
                ' reported is CurrentUser, not the INI file.
                Assert.Equal(other, found)
                Assert.Equal(Protection.SerialNumberSource.CurrentUser, source)
                Using key = Registry.CurrentUser.OpenSubKey(userKey.RegistryKey)
                    ' The serial found in the INI file has been written to the user's registry
                    ' value as well.
                    Assert.Equal(other, key.GetValue(userKey.Value))
                End Using

                File.Delete(iniPath)
                ' With neither a registry value nor the INI file for ProgId + 2, GetSeriennummer
                ' returns False, sets found to the empty string and the source to None.
                Assert.False(Protection.GetSeriennummer(info, ProgId + 2, False, New Settings, found, source))
                Assert.Equal(String.Empty, found)
                Assert.Equal(Protection.SerialNumberSource.None, source)
            Finally
                ' The Finally block removes the INI file and the user's key tree; DeleteSubKeyTree
                ' with False does not throw when the key is already gone.
                File.Delete(iniPath)
                Registry.CurrentUser.DeleteSubKeyTree(userKey.RegistryKey, False)
            End Try
        End Sub
    End Class
End Namespace
