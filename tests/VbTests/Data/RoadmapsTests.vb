Imports Models.Roadmaps
Imports Xunit

Namespace DataTests
    ''' <summary>The roadmaps page on a component system of 012's Kernel, on MariaDB.</summary>
    Public Class RoadmapsTests
        ''' <summary>
        ''' The roadmap is written through one system from the Kernel and read through a second, so
        ''' the view model only sees it by loading it from the database, not from the first system's
        ''' tracked objects.
        ''' </summary>
        <Fact>
        Public Sub RoadmapsPageOpensOnTheKernelsSystemListsTheStoredRoadmapsAndSavesADeletionAtOnce()
            Dim system = New Repositories.DCS.Kernel(Contexts).Get(Of IRoadmapsDataComponentSystem)()
            Dim roadmap As New Roadmap With {.Id = Guid.NewGuid(), .Name = "Kassensystem", .Shortname = "KS", .From = New Date(Date.Today.Year, 3, 1), .Until = New Date(Date.Today.Year, 9, 30)}
            system.Roadmaps.Add(roadmap)
            system.SaveChanges()
            Try
                Dim viewModel As New ViewModels.Roadmaps.RoadmapsViewModel(New Repositories.DCS.Kernel(Contexts).Get(Of IRoadmapsDataComponentSystem)())
                viewModel.LoadDataAsync().Wait()
                ' Single fails the test if the stored roadmap is missing from the loaded list or
                ' appears in it more than once.
                viewModel.List.SelectedRoadmap = viewModel.List.Roadmaps.Single(Function(r) r.Id = roadmap.Id)
                Assert.Equal("Kassensystem", viewModel.List.SelectedRoadmap.Name)
                viewModel.List.RemoveRoadmap()
                ' The test calls no SaveChanges after RemoveRoadmap, so a null from a fresh
                ' repository shows that removing from the list writes the deletion at once.
                Assert.Null(New Repositories.Roadmaps.RoadmapsRepository(Contexts.ContextFactory).GetRoadmap(roadmap.Id))
            Finally
                ' Cleanup runs even when an assertion fails, removing the row by its id in case
                ' the deletion never reached the database.
                RemoveRows(Function(c) c.RoadmapsSet, Function(x) x.RoadmapUID = roadmap.Id)
            End Try
        End Sub
    End Class
End Namespace
