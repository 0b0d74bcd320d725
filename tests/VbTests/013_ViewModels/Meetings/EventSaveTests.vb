Imports Models.Events
Imports ViewModels.EventManagement
Imports Xunit

''' <summary>
''' Drives EventViewModel's save through InterfaceFake proxies. These answer only the members
''' registered by name; any other member gives an empty sequence, a nested fake, a default value or
''' Nothing.
''' </summary>
Public Class EventSaveTests

    <Fact>
    Public Async Function Event_SavesRepositoryAndDataComponentsThenTellsTheClientsAndKeepsItsChangesWhenTheSaveFails() As Task
        Dim festival As New [Event] With {.EventUID = Guid.NewGuid()}
        ' failing decides whether the repository's SaveChanges throws. saved records the order in
        ' which the two SaveChanges calls succeed, and sent collects each id list passed to
        ' SendEventsSaved.
        Dim failing = True, saved As New List(Of String), sent As New List(Of IEnumerable(Of Guid))
        ' GetEvent returns festival for any id, so LoadEventAsync further down loads this object.
        Dim events = New InterfaceFake(Of IEventsRepository)().Answer("GetEvent", Function(a) festival)
        Dim repository = New InterfaceFake(Of IEventsUnitOfWork)().Answer("get_Events", Function(a) events.Instance).
            Answer("SaveChanges", Function(a)
                                      ' The final check expects saved to hold exactly the
                                      ' repository entry followed by the data components entry. So
                                      ' the failed attempt must not reach the data components
                                      ' save.
                                      If failing Then Throw New InvalidOperationException("database gone")
                                      saved.Add("repository")
                                      Return Nothing
                                  End Function)
        Dim dataComponents = New InterfaceFake(Of IEventsDataComponentSystem)().Answer("SaveChanges", Function(a)
                                                                                                           saved.Add("data components")
                                                                                                           Return Nothing
                                                                                                       End Function)
        Dim client = New InterfaceFake(Of IEventMessagesClient)().Answer("SendEventsSaved", Function(a)
                                                                                              sent.Add(DirectCast(a(0), IEnumerable(Of Guid)))
                                                                                              Return Nothing
                                                                                          End Function)
        ' The services and command factory fakes have no answers, so every interface they return
        ' is another empty fake.
        Dim viewModel As New EventViewModel(repository.Instance, dataComponents.Instance, New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Instance,
                                            New InterfaceFake(Of IEventModuleCommandsFactory)().Instance, New ViewModels.CommandComponentSystem(), client.Instance)
        Await viewModel.EventDetails.LoadEventAsync(festival.EventUID)
        ' Marking only the Members part as changed is expected to make the whole view model report
        ' HasChanges.
        viewModel.Members.HasChanges = True
        Assert.True(viewModel.HasChanges)

        ' The repository throws here, yet the await completes. Members keeps its changes and no
        ' message goes out.
        Await viewModel.SaveChangesAsync()
        Assert.True(viewModel.Members.HasChanges)
        Assert.Empty(sent)

        failing = False
        ' With the failure gone, the save runs the repository first and then the data components.
        ' It sends one message holding only the event's id and clears HasChanges.
        Await viewModel.SaveChangesAsync()
        Assert.Equal({"repository", "data components"}, saved)
        Assert.Equal({festival.EventUID}, sent.Single())
        Assert.False(viewModel.HasChanges)
    End Function

End Class
