Imports HumanResourcesEnums
Imports Repositories.Documents
Imports ViewModels.Documents
Imports Xunit

Namespace DataTests
    ''' <summary>Documents and base folders on MariaDB.</summary>
    Public Class DocumentsTests
        <Fact>
        Public Sub BaseFolderKeepsTheFunctionsPickedInItsViewModelAndGoesWithThem()
            ' Each step works on a freshly loaded view model, so every check reads what the
            ' database holds.
            Dim viewModel = LoadedViewModel()
            ' CreateNewFolder selects the new folder, so its id is known before any save and the
            ' cleanup can use it.
            viewModel.CreateNewFolder()
            Dim id = viewModel.SelectedBaseFolder.BaseFolderUID
            Try
                viewModel.FolderName = "Vorlagen"
                Pick(viewModel, BasisordnerFunktionen.Vorlagen, True)
                Pick(viewModel, BasisordnerFunktionen.SmartDocx, True)
                ' After saving, the folder holds Vorlagen and SmartDocx, and the view model shows
                ' no unsaved changes.
                viewModel.SaveChangesAsync().Wait()
                Assert.False(viewModel.HasUnsavedChanges)

                Dim again = LoadedViewModel()
                again.SelectedBaseFolder = again.BaseFolders.Single(Function(f) f.BaseFolderUID = id)
                Assert.Equal("Vorlagen", again.FolderName)
                ' Vorlagen is dropped and Word_Excel_Vorlagen added, so SmartDocx should stay and
                ' the stored set becomes Word_Excel_Vorlagen plus SmartDocx.
                Pick(again, BasisordnerFunktionen.Vorlagen, False)
                Pick(again, BasisordnerFunktionen.Word_Excel_Vorlagen, True)
                again.SaveChangesAsync().Wait()

                Dim afterwards = LoadedViewModel()
                afterwards.SelectedBaseFolder = afterwards.BaseFolders.Single(Function(f) f.BaseFolderUID = id)
                ' Both sides are sorted, so the order of Functions does not matter.
                Assert.Equal({BasisordnerFunktionen.Word_Excel_Vorlagen, BasisordnerFunktionen.SmartDocx}.OrderBy(Function(x) x),
                             afterwards.Functions.Where(Function(f) f.IsSelected).Select(Function(f) f.Function).OrderBy(Function(x) x))
                ' Deleting the folder must also remove its rows in
                ' BasisordnerStandardZuweisungenSet, as the two checks below show.
                afterwards.DeleteSelectedFolder()
                afterwards.SaveChangesAsync().Wait()
                Using context = Contexts.ContextFactory.Invoke()
                    Assert.False(context.BasisordnerSet.Any(Function(x) x.BasisordnerUID = id))
                    Assert.False(context.BasisordnerStandardZuweisungenSet.Any(Function(x) x.BasisordnerUID = id))
                End Using
            Finally
                ' The cleanup removes by folder id whatever an early failure left, assignments
                ' first, then the folder.
                RemoveRows(Function(c) c.BasisordnerStandardZuweisungenSet, Function(x) x.BasisordnerUID = id)
                RemoveRows(Function(c) c.BasisordnerSet, Function(x) x.BasisordnerUID = id)
            End Try
        End Sub

        Private Shared Function LoadedViewModel() As EditBaseFoldersViewModel
            ' Each call builds its own repository over the factory, so the folders are read anew
            ' from the database.
            Dim viewModel As New EditBaseFoldersViewModel(New BaseFoldersRepository(Contexts.ContextFactory), New Rethrowing(), Nothing)
            viewModel.LoadFoldersAsync().Wait()
            Return viewModel
        End Function

        Private Shared Sub Pick(viewModel As EditBaseFoldersViewModel, [function] As BasisordnerFunktionen, picked As Boolean)
            ' Single fails unless the function is listed exactly once; setting IsSelected is how
            ' the test picks or drops it.
            viewModel.Functions.Single(Function(f) f.Function = [function]).IsSelected = picked
        End Sub
    End Class
End Namespace
