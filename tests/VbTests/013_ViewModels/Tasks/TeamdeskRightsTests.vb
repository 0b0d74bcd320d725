Imports Models.EmploymentRights
Imports Models.Solrotro
Imports ViewModels.Services
Imports ViewModels.Solrotro.Rights
Imports Xunit

Public Class TeamdeskRightsTests

    <Fact>
    Public Async Function TeamdeskRights_OfSeveralRecordsAreMergedForTheSignedInUser() As Task
        Dim user = Guid.NewGuid()
        ' Each record's Value is a JSON object that sets a single flag to true.
        Dim records As IList(Of EmploymentRight) = {New EmploymentRight With {.Value = "{""AllowFeeds"":true}"},
                                                    New EmploymentRight With {.Value = "{""AllowMeTab"":true}"}}
        ' Answers with the records only when asked for the signed-in user's id, and with an empty
        ' array for any other id.
        Dim rightsRepository = New InterfaceFake(Of IEmploymentRightsRepository)().Answer("GetEmploymentRights",
            Function(args) If(DirectCast(args(0), Guid) = user, records, New EmploymentRight() {})).Instance
        Dim unitOfWork = New InterfaceFake(Of ISolrotroUnitOfWork)().Answer("get_EmploymentRights", Function(args) rightsRepository).Instance
        ' The signed-in user's employment id is given as a nullable Guid, the type this member
        ' returns.
        Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(args) CType(user, Guid?)).Instance
        Dim services = New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(args) environment).Instance
        Dim viewModel As New ApplyTeamdeskRightsViewModel(unitOfWork, services)
        Dim changes = 0
        ' Counts RightsChanged events so the test can tell how often the merged rights were
        ' published.
        AddHandler viewModel.RightsChanged, Sub(sender, e) changes += 1

        Await viewModel.LoadRights()

        Assert.True(viewModel.Rights.AllowFeeds)
        Assert.True(viewModel.Rights.AllowMeTab)
        ' A flag that no record sets stays false after merging.
        Assert.False(viewModel.Rights.AllowStartTab)
        ' Only one event is raised for the whole load, not one per record.
        Assert.Equal(1, changes)
    End Function

End Class
