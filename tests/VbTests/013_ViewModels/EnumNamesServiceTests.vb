Imports HumanResourcesEnums
Imports ViewModels.Services
Imports Xunit

Public Class EnumNamesServiceTests

    <Fact>
    Public Sub GermanEnumNamesService_GivesTheGermanNames()
        ' One service instance names enums from several namespaces through GetName.
        Dim names As IEnumNamesService = New GermanEnumNamesService()
        Assert.Equal("Weiblich", names.GetName(Geschlecht.Weiblich))
        Assert.Equal("Kassenbuch", names.GetName(ProgrammIds.Kassenbuch))
        ' Passing True appends the enum's numeric value in parentheses after its name.
        Assert.Equal($"Kassenbuch ({CInt(ProgrammIds.Kassenbuch)})", names.GetName(ProgrammIds.Kassenbuch, True))
        Assert.Equal("13 Points", names.GetName(Models.TaskManagement.TaskPoints.P13))
        Assert.Equal("Alle", names.GetName(Models.TaskManagement.TaskSelectionListContents.All))
        Assert.Equal("Noch nicht abgestimmt", names.GetName(ViewModels.MeetingManagement.BoardVoting.BoardVotingKind.NotVoted))
        ' The same class also implements the exports interface, whose GetName covers export field
        ' enums such as the time fields.
        Dim exports As IExportsEnumNamesService = New GermanEnumNamesService()
        Assert.Equal("Stunden (Brutto)", exports.GetName(GLExports.Times.TimeFields.HoursBrutto))
    End Sub

End Class
