Imports Models.MeetingManagement
Imports ViewModels.MeetingManagement
Imports Xunit
Imports TerminAlternativeVoting = HumanResourcesEnums.TerminAlternativeVoting

''' <summary>
''' Checks how MeetingAlternativeVotingsViewModel counts the stored votes of each alternative and
''' records the user's own vote.
''' </summary>
Public Class MeetingVotingTests

    ''' <summary>
    ''' Show raises AlternativesChanged first and then SelectedAlternativeChanged for the first
    ''' item. First() throws on an empty sequence.
    ''' </summary>
    Private Class AlternativeMessages
        Implements MeetingAlternativeVotingsViewModel.IAlternativeMessages
        Public Event SelectedAlternativeChanged(alternative As MeetingAlternative) Implements MeetingAlternativeVotingsViewModel.IAlternativeMessages.SelectedAlternativeChanged
        Public Event AlternativesChanged(alternatives As IEnumerable(Of MeetingAlternative)) Implements MeetingAlternativeVotingsViewModel.IAlternativeMessages.AlternativesChanged
        Public Sub Show(alternatives As IEnumerable(Of MeetingAlternative))
            RaiseEvent AlternativesChanged(alternatives)
            RaiseEvent SelectedAlternativeChanged(alternatives.First())
        End Sub
    End Class

    <Fact>
    Public Sub Votings_CountTheVotesOfEachDateAndTakeTheUsersVote()
        Dim first As New MeetingAlternative With {.AlternativeUID = Guid.NewGuid()}
        Dim second As New MeetingAlternative With {.AlternativeUID = Guid.NewGuid()}
        Dim stored As New List(Of AlternativeVoting)
        ' first gets Ok, Ok, NichtOk and Keine_Angabe, and second gets Vielleicht. Each vote comes
        ' from a different fresh employment id.
        For Each pair In {(first, TerminAlternativeVoting.Ok), (first, TerminAlternativeVoting.Ok), (first, TerminAlternativeVoting.NichtOk),
                          (first, TerminAlternativeVoting.Keine_Angabe), (second, TerminAlternativeVoting.Vielleicht)}
            stored.Add(New AlternativeVoting With {.AlternativeUID = pair.Item1.AlternativeUID, .Voting = pair.Item2, .EmploymentUID = Guid.NewGuid()})
        Next
        Dim added As New List(Of AlternativeVoting)
        Dim votings = New InterfaceFake(Of IAlternativeVotingsRepository)().
            Answer("GetAlternativeVotings", Function(args) stored.Where(Function(v) DirectCast(args(0), IEnumerable(Of Guid)).Contains(v.AlternativeUID)).ToList()).
            Answer("Add", Function(args)
                              added.Add(DirectCast(args(0), AlternativeVoting))
                              Return Nothing
                          End Function)
        Dim repository = New InterfaceFake(Of IMeetingsUnitOfWork)().Answer("get_AlternativeVotings", Function(args) votings.Instance)
        Dim user As New Participant With {.Type = ParticipantType.Employee, .TypeItemUID = Guid.NewGuid(), .TypeItemName = "Anna"}
        ' UserParticipant returns Anna, an employee whose TypeItemUID the new vote should carry.
        Dim participants = New InterfaceFake(Of MeetingAlternativeVotingsViewModel.IParticipantMessages)().Answer("get_UserParticipant", Function(args) user)
        Dim alternatives As New AlternativeMessages()
        Dim viewModel As New MeetingAlternativeVotingsViewModel(repository.Instance, Nothing, alternatives, participants.Instance)

        ' Show selects first, so Votings should hold first's four stored votes.
        alternatives.Show({first, second})

        Assert.True(Threading.SpinWait.SpinUntil(Function() viewModel.Votings.Count = 4 AndAlso viewModel.BusyOperations = 0, 5000))
        ' first counts two Ok, no Maybe and one NotOk; its Keine_Angabe vote is counted in none of
        ' the three. second's single Vielleicht counts as Maybe.
        Assert.Equal({2, 0, 1}, {first.VotingsOk, first.VotingsMaybe, first.VotingsNotOk})
        Assert.Equal({0, 1, 0}, {second.VotingsOk, second.VotingsMaybe, second.VotingsNotOk})

        ' Voting Ok adds one AlternativeVoting for the user and raises first's Ok count from 2 to
        ' 3.
        viewModel.UserVoting = BoardVoting.BoardVotingKind.Ok
        Assert.Equal(3, first.VotingsOk)
        Assert.Equal(user.TypeItemUID, added.Single().EmploymentUID)
    End Sub

End Class
