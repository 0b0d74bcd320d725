Imports Models.Common
Imports Models.MeetingManagement
Imports ViewModels.MeetingManagement
Imports Xunit

''' <summary>
''' Checks which filters MeetingListViewModel sends, how it orders the meetings and how it keeps the
''' selection.
''' </summary>
Public Class MeetingListTests

    <Fact>
    Public Async Function MeetingList_AsksForTheMeetingsUpToFilterUntilInTheSelectedStatesAndKeepsTheSelection() As Task
        Dim planned As New State With {.StateUID = Guid.NewGuid()}, cancelled As New State With {.StateUID = Guid.NewGuid()}
        Dim board As New ListMeeting With {.MeetingUID = Guid.NewGuid(), .Day = Date.Today}
        Dim review As New ListMeeting With {.MeetingUID = Guid.NewGuid(), .Day = Date.Today.AddDays(-3)}
        Dim asked As New List(Of MeetingListFilter)
        ' Each call records its filter, so asked(0) and asked(1) are the filters of successive
        ' loads. Every call returns board before review, whatever the filter says.
        Dim list = New InterfaceFake(Of IMeetingListRepository)().Answer("GetMeetings", Function(a)
                                                                                             asked.Add(DirectCast(a(0), MeetingListFilter))
                                                                                             Return New List(Of ListMeeting) From {board, review}
                                                                                         End Function)
        Dim states = New InterfaceFake(Of IStatesRepository)().Answer("GetStates", Function(a) New List(Of State) From {planned, cancelled})
        Dim repository = New InterfaceFake(Of IMeetingsUnitOfWork)().Answer("get_MeetingListRepository", Function(a) list.Instance).Answer("get_States", Function(a) states.Instance)
        Dim viewModel As New MeetingListViewModel(repository.Instance)
        Dim selected As New List(Of ListMeeting)
        AddHandler viewModel.SelectedMeetingChanged, Sub(sender, meeting) selected.Add(meeting)

        Await viewModel.InitializeAsync()
        ' With cancelled deselected, only planned's id should reach the states filter.
        viewModel.States.Single(Function(s) s.SelectableObject Is cancelled).IsSelected = False
        ' FilterUntil, seven days ahead, is expected as the EndDate of the first filter.
        viewModel.FilterUntil = Date.Today.AddDays(7)
        Await viewModel.LoadMeetingsAsync()
        ' Selecting board raises SelectedMeetingChanged. The later loads keep board selected
        ' without raising it again, since selected ends with one entry.
        viewModel.SelectedMeeting = board
        Await viewModel.LoadFilterAsync()
        ' The Sprint link type and board's id are expected to arrive as SprintUID in the filter.
        Await viewModel.LoadMeetingsAsync(MeetingLinkTyps.Sprint, board.MeetingUID)

        ' Although the repository returns board first, review comes first: it lies three days
        ' earlier, so the meetings are listed by Day ascending.
        Assert.Equal({review, board}, viewModel.Meetings)
        Assert.Equal({board}, selected)
        Assert.Equal(Date.Today.AddDays(7), asked(0).EndDate.Value)
        Assert.Equal({planned.StateUID}, asked(1).States.ToArray())
        Assert.Equal(board.MeetingUID, asked(1).SprintUID.Value)
    End Function

End Class
