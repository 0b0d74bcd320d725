Imports Lorvator.IO
Imports Microsoft.Win32
Imports Xunit

Namespace Datenbanken
    ''' <summary>003's shell-folder paths, read from Mono's registry as from Windows' one.</summary>
    Public Class SpecialFoldersTests
        ''' <summary>
        ''' Key paths relative to a hive. The tests open them under both the current user and the
        ''' local machine.
        ''' </summary>
        Private Const Explorer = "Software\Microsoft\Windows\CurrentVersion\Explorer"
        Private Const ShellFolders = Explorer & "\Shell Folders"

        <Fact>
        Public Sub AUsersFolderWithoutAValueHasNoPath()
            ' Creates an empty Shell Folders key and closes the handle at once; the key itself
            ' stays. With no Cookies value present, the path comes back as Nothing rather than
            ' some fallback.
            Registry.CurrentUser.CreateSubKey(ShellFolders).Dispose()
            Assert.Null(SpecialFolders.LocalUserFolders.CookiesPath())
        End Sub

        <Fact>
        Public Sub TheMachinesPersonalFolderWithoutAValueIsTheDocumentsFolder()
            ' Records whether the Explorer key was absent beforehand, so the Finally block deletes
            ' only a tree this test created.
            Dim created = Registry.LocalMachine.OpenSubKey(Explorer) Is Nothing
            Registry.LocalMachine.CreateSubKey(ShellFolders).Dispose()
            Try
                ' With the machine key present but empty, the personal path falls back to the
                ' runtime's Personal folder.
                Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), SpecialFolders.CommonFolders.PersonalPath())
            Finally
                If created Then Registry.LocalMachine.DeleteSubKeyTree(Explorer)
            End Try
        End Sub
    End Class
End Namespace
