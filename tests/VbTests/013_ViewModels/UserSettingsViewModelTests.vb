Imports HumanResourcesEnums
Imports ViewModels.Common
Imports Xunit

''' <summary>
''' The user settings on the suite's MariaDB, through the program's own settings repository.
''' </summary>
Public Class UserSettingsViewModelTests

    <Fact>
    Public Async Function UserSettings_StoresAndReadsASettingWithoutAJsonService() As Task
        Dim user = Guid.NewGuid()
        ' A real settings repository on the suite's context factory is combined with a fresh user
        ' id, so these rows belong to this test alone.
        Dim settings As New UserSettingsViewModel(New Repositories.Common.SettingsRepository(DataTests.MariaDb.Contexts.ContextFactory), user, New DataTests.MariaDb.Rethrowing())
        Try
            Await settings.OverwriteOrAddUserSettingAsync(New Integer() {3, 5}, Einstellungstypen.Keine)

            ' Reads the value back with the same type, the Benutzer link type and the same user
            ' id; xUnit compares the arrays item by item.
            Assert.Equal({3, 5}, settings.GetUserSetting(Of Integer())(Einstellungstypen.Keine, EinstellungenLinkTypen.Benutzer, user))
        Finally
            ' Runs even when an assertion fails, deleting every settings row linked to this user.
            DataTests.MariaDb.RemoveRows(Function(c) c.EinstellungenSet, Function(s) s.LinkUID = user)
        End Try
    End Function

End Class
