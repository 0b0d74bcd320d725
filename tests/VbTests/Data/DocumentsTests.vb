Imports HumanResourcesEnums
Imports Models.Documents
Imports Repositories.Documents
Imports Xunit

Namespace DataTests
    ''' <summary>Documents and base folders on MariaDB.</summary>
    Public Class DocumentsTests
        <Fact>
        Public Sub BaseFolderKeepsTheFunctionsItIsGivenAndGoesWithThem()
            Dim folders As New BaseFoldersRepository(Contexts.ContextFactory)
            Dim folder As New BaseFolder With {.BaseFolderUID = Guid.NewGuid(), .Name = "Vorlagen", .Number = 7, .DefaultPath = "/srv/vorlagen",
                .AssignedFunctions = New List(Of BasisordnerFunktionen) From {BasisordnerFunktionen.Vorlagen, BasisordnerFunktionen.SmartDocx}}
            folders.Add(folder)
            folders.SaveChanges()

            Dim again As New BaseFoldersRepository(Contexts.ContextFactory)
            Dim loaded = again.GetFolders().Single(Function(f) f.BaseFolderUID = folder.BaseFolderUID)
            loaded.AssignedFunctions = New List(Of BasisordnerFunktionen) From {BasisordnerFunktionen.SmartDocx, BasisordnerFunktionen.Word_Excel_Vorlagen}
            loaded.Name = "Dokumentvorlagen"
            again.MarkAsChanged(loaded)
            again.SaveChanges()

            Dim afterwards As New BaseFoldersRepository(Contexts.ContextFactory)
            Dim changed = afterwards.GetFolders().Single(Function(f) f.BaseFolderUID = folder.BaseFolderUID)
            Assert.Equal("Dokumentvorlagen", changed.Name)
            Assert.Equal({BasisordnerFunktionen.Word_Excel_Vorlagen, BasisordnerFunktionen.SmartDocx}.OrderBy(Function(x) x), changed.AssignedFunctions.OrderBy(Function(x) x))

            afterwards.Delete(changed)
            afterwards.SaveChanges()
            Using context = Contexts.ContextFactory.Invoke()
                Assert.False(context.BasisordnerSet.Any(Function(x) x.BasisordnerUID = folder.BaseFolderUID))
                Assert.False(context.BasisordnerStandardZuweisungenSet.Any(Function(x) x.BasisordnerUID = folder.BaseFolderUID))
            End Using
        End Sub
    End Class
End Namespace
