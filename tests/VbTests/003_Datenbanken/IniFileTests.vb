Imports System.IO
Imports Lorvator.IO
Imports Xunit

Namespace Datenbanken
    Public Class IniFileTests
        <Fact>
        Public Sub ValuesWrittenAndSavedAreReadBackFromTheFile()
            Dim fileName = Path.Combine(Path.GetTempPath(), $"ini-{Guid.NewGuid()}.ini")
            Try
                Dim ini As New IniFile(fileName)
                ' With True, a missing key is answered with the given default and also added. That
                ' is why the reread file still returns "standard" for Header, although it was
                ' never set explicitly.
                Assert.Equal("standard", ini.GetValue("Application", "Header", True, "standard"))
                ini.SetValue("Application", "Title", "Zeiterfassung", False)
                ' Writes to the file name given to the constructor. Without it, the second
                ' instance would read an empty file.
                ini.SaveFile()

                Dim reread As New IniFile(fileName)
                Assert.Equal("Zeiterfassung", reread.GetValue("Application", "Title"))
                Assert.Equal("standard", reread.GetValue("Application", "Header"))
                Assert.Contains("[Application]", File.ReadAllText(fileName))
            Finally
                File.Delete(fileName)
            End Try
        End Sub

        <Fact>
        Public Sub KeysWithoutASectionAreReadBackAsTheirOwn()
            Dim fileName = Path.Combine(Path.GetTempPath(), $"ini-{Guid.NewGuid()}.ini")
            Try
                Dim ini As New IniFile(fileName)
                ini.SetValue("Application", "Title", "Zeiterfassung", False)
                ' Nothing as the section puts the key outside any section.
                ini.SetValue(Nothing, "Version", "2", False)
                ini.SaveFile()

                Dim reread As New IniFile(fileName)
                ' The sectionless key is read back with Nothing.
                Assert.Equal("2", reread.GetValue(Nothing, "Version"))
                ' It does not end up under "Application", even though it was set after that
                ' section existed.
                Assert.Null(reread.FindKey("Application", "Version", False))
            Finally
                File.Delete(fileName)
            End Try
        End Sub

        <Fact>
        Public Sub DeletedKeysAndRenamedSectionsAreGone()
            ' Without a file name the instance works only in memory, so nothing needs cleaning up.
            Dim ini As New IniFile()
            ini.SetValue("Alt", "A", "1", False)
            ini.SetValue("Alt", "B", "2", False)
            ini.DeleteKey("Alt", "A")
            ' Renaming moves the remaining keys under the new name. The old name is no longer
            ' found, and the deleted key does not come back.
            ini.RenameSection("Alt", "Neu")
            Assert.Null(ini.FindSection("Alt", False))
            Assert.Null(ini.FindKey("Neu", "A", False))
            Assert.Equal("2", ini.GetValue("Neu", "B"))
        End Sub
    End Class
End Namespace
