Imports HumanResourcesEnums
Imports Models.MeetingManagement
Imports ViewModels.MeetingManagement
Imports Xunit

''' <summary>
''' Drives MeetingCenterViewModel's agenda: adding tops and sub-tops, setting a top's state, and
''' deleting a top with its children and protocols.
''' </summary>
Public Class MeetingCenterAgendaTests

    <Fact>
    Public Async Function MeetingCenter_AddsTopsAfterTheirSiblingsDeletesATopWithItsSubTopsAndSetsTheTopState() As Task
        Dim meeting As New Meeting With {.MeetingUID = Guid.NewGuid()}
        Dim first As New MeetingTop With {.TopUID = Guid.NewGuid(), .MeetingUID = meeting.MeetingUID, .SortId = 1}
        Dim added As New List(Of MeetingTop), deleted As New List(Of MeetingTop), changed As New List(Of MeetingTop)
        ' GetMeetingTops returns only first, and GetNewUniqueId yields a fresh Guid per call. Add,
        ' Delete and MarkAsChanged record their first argument, so the test sees which tops reach
        ' the repository and in what order.
        Dim tops = New InterfaceFake(Of ITopsRepository)().
            Answer("GetMeetingTops", Function(a) {first}).
            Answer("GetNewUniqueId", Function(a) Guid.NewGuid()).
            Answer("Add", Function(a) Record(added, a)).Answer("Delete", Function(a) Record(deleted, a)).Answer("MarkAsChanged", Function(a) Record(changed, a))
        Dim meetings = New InterfaceFake(Of IMeetingsRepository)().Answer("GetMeeting", Function(a) meeting)
        Dim firstsProtocol As New Models.Common.Protocol With {.ProtocolUID = Guid.NewGuid()}, deletedProtocols As New List(Of Models.Common.Protocol)
        ' Only a call with exactly two arguments, the Top link type and first's id, gets
        ' firstsProtocol back. Every other call gets an empty array, so sub1 has no protocols to
        ' delete.
        Dim protocols = New InterfaceFake(Of Models.Common.IProtocolsRepository)().
            Answer("GetProtocols", Function(a) If(a.Length = 2 AndAlso a(0).Equals(ProtokollLinkTypen.Top) AndAlso a(1).Equals(first.TopUID), {firstsProtocol}, {})).
            Answer("Delete", Function(a) Record(deletedProtocols, a))
        Dim repository = New InterfaceFake(Of IMeetingsUnitOfWork)().Answer("get_Tops", Function(a) tops.Instance).Answer("get_Meetings", Function(a) meetings.Instance).Answer("get_Protocols", Function(a) protocols.Instance)
        Dim user = Guid.NewGuid()
        Dim environment = New InterfaceFake(Of ViewModels.Services.IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(a) user)
        Dim services = New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Answer("GetEnvironmentProvider", Function(a) environment.Instance)
        ' The factory builds real child view models on the same unit of work. The user id is
        ' passed to the protocols view model.
        Dim factory = New InterfaceFake(Of ViewModels.Solrotro.ISolrotroViewModelsFactory)().
            Answer("GetMeetingListViewModel", Function(a) New MeetingListViewModel(repository.Instance)).
            Answer("GetProtocolsViewModel", Function(a) New ViewModels.Common.ProtocolsViewModel(repository.Instance, user)).
            Answer("GetServiceTripsViewModel", Function(a) New ViewModels.ServiceTrips.ServiceTripsViewModel(Nothing))
        Dim viewModel As New MeetingCenterViewModel(repository.Instance, factory.Instance, services.Instance)

        viewModel.SelectedMeeting = New ListMeeting With {.MeetingUID = meeting.MeetingUID}
        ' Selecting a meeting loads asynchronously. The test waits until first is selected and
        ' BusyOperations is back to zero.
        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.SelectedTop Is first AndAlso viewModel.BusyOperations = 0, 5000))

        ' The new top sits at the root with an empty ParentUID. It gets SortId 2, after first's 1,
        ' and its creator is the id from GetUserEmploymentId.
        Await viewModel.AddTopAsync()
        Dim second = viewModel.SelectedTop
        Assert.Equal((Guid.Empty, 2, user), (second.ParentUID, second.SortId, second.CreatorUID))
        viewModel.SelectedTop = first
        ' With first selected, the sub-top gets first as parent and SortId 1, since first had no
        ' children.
        Await viewModel.AddSubTopAsync()
        Dim sub1 = viewModel.SelectedTop
        Assert.Equal((first.TopUID, 1), (sub1.ParentUID, sub1.SortId))
        Assert.Equal({second, sub1}, added)

        ' With sub1 still selected, setting TopState marks only sub1 as changed.
        viewModel.TopState = TerminAgendaStatus.Erledigt
        Assert.Equal({sub1}, changed)

        viewModel.SelectedTop = first
        ' Deleting first removes first and then its sub-top sub1, plus first's protocol. second
        ' remains and becomes the selection.
        Await viewModel.DeleteSelectedTopAsync()
        Assert.Equal({first, sub1}, deleted)
        Assert.Equal({firstsProtocol}, deletedProtocols)
        Assert.Equal({second}, viewModel.Tops)
        Assert.Same(second, viewModel.SelectedTop)
    End Function

    ''' <summary>
    ''' Casts the first call argument to T and appends it, so a wrong argument type throws
    ''' InvalidCastException. Returning Nothing lets it answer members with or without a return
    ''' value.
    ''' </summary>
    Private Shared Function Record(Of T)(list As List(Of T), args As Object()) As Object
        list.Add(DirectCast(args(0), T))
        Return Nothing
    End Function

End Class
