Imports Models.MeetingManagement
Imports ViewModels.MeetingManagement
Imports Xunit

''' <summary>
''' Checks MeetingPollsViewModel's selection of a poll, its vote list and the numbering of new
''' options.
''' </summary>
Public Class MeetingPollsTests

    <Fact>
    Public Sub Polls_ShowTheVotesOfTheSelectedOptionAndNumberNewOptionsAfterTheLast()
        Dim meeting = Guid.NewGuid()
        Dim poll As New MeetingPoll With {.PollUID = Guid.NewGuid(), .MeetingUID = meeting, .SortId = 1}
        ' Option sort ids are 2 and 5, and the repository returns them as no, then yes.
        Dim yes As New PollOption With {.OptionUID = Guid.NewGuid(), .PollUID = poll.PollUID, .SortId = 2}
        Dim no As New PollOption With {.OptionUID = Guid.NewGuid(), .PollUID = poll.PollUID, .SortId = 5}
        Dim votes = {New PollVote With {.OptionUID = yes.OptionUID, .ParticipantName = "Anna"},
                     New PollVote With {.OptionUID = yes.OptionUID, .ParticipantName = "Ben"},
                     New PollVote With {.OptionUID = no.OptionUID, .ParticipantName = "Cem"}}
        ' Each getter call builds a fresh nested fake. That is harmless here because every answer
        ' returns the same fixed objects.
        Dim repository = New InterfaceFake(Of IMeetingsUnitOfWork)().
            Answer("get_Polls", Function(a) New InterfaceFake(Of IMeetingPollsRepository)().Answer("GetMeetingPolls", Function(b) {poll}).Instance).
            Answer("get_PollOptions", Function(a) New InterfaceFake(Of IMeetingPollOptionsRepository)().Answer("GetPollOptions", Function(b) {no, yes}).Instance).
            Answer("get_PollVotes", Function(a) New InterfaceFake(Of IMeetingPollVotesRepository)().Answer("GetOptionVotes", Function(b) votes).Instance)
        Dim enumNames = New InterfaceFake(Of ViewModels.Services.IEnumNamesService)().Instance
        ' The enum names service has no answers, so its members return defaults or empty
        ' sequences.
        Dim viewModel As New MeetingPollsViewModel(repository.Instance, Nothing, enumNames)

        viewModel.LoadPolls(meeting)
        ' Selecting yes shows only its two votes; Cem's vote belongs to no.
        viewModel.SelectedOption = yes

        Assert.Same(poll, viewModel.SelectedPoll)
        Assert.Equal({"Anna", "Ben"}, viewModel.Votes.Select(Function(v) v.ParticipantName))
        ' The new option gets SortId 6, the highest existing SortId 5 plus one, rather than the
        ' option count plus one. It starts with no votes.
        viewModel.CreateNewOption()
        Assert.Equal(6, viewModel.SelectedOption.SortId)
        Assert.Empty(viewModel.Votes)

        ' Deleting the new option leaves the loaded options in their original order, no before
        ' yes.
        viewModel.DeleteSelectedOption()
        Assert.Equal({no, yes}, viewModel.PollOptions)
        viewModel.DeleteSelectedPoll()
        Assert.Empty(viewModel.Polls)
    End Sub

End Class
