Imports Models.LocationManagement
Imports ViewModels.LocationManagement
Imports Xunit

Public Class SelectLocationTests

    <Fact>
    Public Async Function EditsOfTwoLocationsInTurnAreBothMarkedForSaving() As Task
        Dim hall As New Location With {.LocationUID = Guid.NewGuid(), .Description = "Stadthalle"}
        Dim barn As New Location With {.LocationUID = Guid.NewGuid(), .Description = "Scheune"}
        ' The fake records every location passed to MarkAsChanged, in call order.
        Dim changed As New List(Of Location)
        Dim repository = New InterfaceFake(Of ILocationsRepository)().
            Answer("GetLocations", Function(a) {hall, barn}).
            Answer("MarkAsChanged", Function(a)
                                        changed.Add(DirectCast(a(0), Location))
                                        Return Nothing
                                    End Function)
        ' SearchTown is set so that SearchAsync has a search term and loads both locations through
        ' GetLocations.
        Dim selection As New SelectLocationViewModel(repository.Instance, Nothing, Nothing) With {.SearchTown = "Wangen"}
        Await selection.SearchAsync()

        ' Both locations get the same new town one after the other. The second edit must mark the
        ' barn rather than count again for the hall.
        selection.SelectedLocation = hall
        selection.Town = "Lindau"
        selection.SelectedLocation = barn
        selection.Town = "Lindau"
        ' The order matters: the hall is marked on the first edit and the barn on the second.
        Assert.Equal({hall, barn}, changed)
    End Function

End Class
