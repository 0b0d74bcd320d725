Imports ViewModels.Documents
Imports ViewModels.Documents.Commands
Imports Xunit

Public Class EditDocumentTests

    <Fact>
    Public Sub NewDocument_IsHandedToTheFactorysAddCommandUnderTheLinkAsOneNamedFile()
        Dim added As New List(Of Object())
        ' The fake records the argument array of each AddDocuments call and returns True, so the
        ' call counts as successful.
        Dim addCommand = New InterfaceFake(Of IAddDocumentsCommand)().Answer("AddDocuments", Function(a)
                                                                                               added.Add(a)
                                                                                               Return True
                                                                                           End Function)
        ' Each request to the factory for an add command returns the recording fake.
        Dim commands = New InterfaceFake(Of IDocumentCommandsFactory)().Answer("GetAddDocumentCommand", Function(a) addCommand.Instance)
        Dim viewModel As New EditDocumentViewModel(Nothing, commands.Instance)
        Dim saved = 0, meeting = Guid.NewGuid()
        AddHandler viewModel.FileSaved, Sub(s) saved += 1
        ' The link has to be set before saving, because the save passes it on to the add command.
        viewModel.SetLinks(HumanResourcesEnums.AnhangLinkTypen.Termin, meeting)

        ' Name and extension are joined with a dot. The writer delegate's three bytes become the
        ' file's data.
        viewModel.SaveDocument("Protokoll", "docx", Nothing, Sub(s) s.Write({1, 2, 3}, 0, 3), Nothing)

        ' Single fails unless AddDocuments was called exactly once.
        Dim handed = added.Single()
        ' Arguments arrive as the link id, then the link type, then the files.
        Assert.Equal((meeting, HumanResourcesEnums.AnhangLinkTypen.Termin), (DirectCast(handed(0), Guid), DirectCast(handed(1), HumanResourcesEnums.AnhangLinkTypen)))
        Dim file = DirectCast(handed(2), IEnumerable(Of StreamFile)).Single()
        Assert.Equal("Protokoll.docx", file.Filename)
        Assert.Equal(New Byte() {1, 2, 3}, file.Data)
        ' FileSaved is raised once, after the add command has accepted the file.
        Assert.Equal(1, saved)
    End Sub

End Class
