Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports HumanResourcesEnums
Imports Models.MeetingManagement

Namespace MeetingManagement
''' <summary>
''' The votes on a meeting's alternative dates. It counts each alternative's Ok, Maybe and NotOk
''' votes, lists the votes of the selected alternative and lets the user participant cast a vote.
''' Alternatives and participants reach it through the messages handed to the constructor.
''' </summary>
Public Class MeetingAlternativeVotingsViewModel
    Inherits AutoSaveViewModelBase

    ''' <summary>
    ''' This view model only subscribes to these events. AlternativesChanged reloads all votes,
    ''' while SelectedAlternativeChanged only refilters those already loaded.
    ''' </summary>
    Public Interface IAlternativeMessages
        Event SelectedAlternativeChanged(alternative As MeetingAlternative)
        Event AlternativesChanged(alternatives As IEnumerable(Of MeetingAlternative))
    End Interface

    ''' <summary>
    ''' UserParticipant supplies the employment id that identifies the user's own vote.
    ''' </summary>
    Public Interface IParticipantMessages
        Event UserParticipantChanged(participant As Participant)
        Event ParticipantChanged(participant As Participant)
        Event ParticipantsChanged(participants As IEnumerable(Of Participant))
        ReadOnly Property UserParticipant As Participant
    End Interface

    Private ReadOnly _repository As IMeetingsUnitOfWork
    Private ReadOnly _servicesFactory As Services.IServicesFactory
    Private ReadOnly _participantMessages As IParticipantMessages
    Private _alternatives As New List(Of MeetingAlternative)
    ''' <summary>
    ''' This holds the votes of every loaded alternative. Votings is the subset for the selected
    ''' alternative, rebuilt by SetVotings.
    ''' </summary>
    Private _allVotings As New List(Of AlternativeVoting)
    Private _selectedAlternative As MeetingAlternative

    Public Sub New(repository As IMeetingsUnitOfWork, services As Services.IServicesFactory, alternativeMessages As IAlternativeMessages, participantMessages As IParticipantMessages)
        _repository = repository
        _servicesFactory = services
        _participantMessages = participantMessages
        ' Either message source may be Nothing. Without alternative messages no votes are ever
        ' loaded.
        If alternativeMessages IsNot Nothing Then
            AddHandler alternativeMessages.AlternativesChanged, AddressOf HandleAlternativesChanged
            AddHandler alternativeMessages.SelectedAlternativeChanged, AddressOf HandleSelectedAlternativeChanged
        End If
        If participantMessages IsNot Nothing Then
            ' A new user participant only re-raises UserVoting, because that value is looked up
            ' again on each read.
            AddHandler participantMessages.UserParticipantChanged, Sub(participant) OnPropertyChanged(NameOf(UserVoting))
        End If
    End Sub

    Private _votings As New ObservableCollection(Of AlternativeVoting)
    ''' <summary>
    ''' The votes cast on the selected alternative.
    ''' </summary>
    Public Property Votings As ObservableCollection(Of AlternativeVoting)
        Get
            Return _votings
        End Get
        Private Set(value As ObservableCollection(Of AlternativeVoting))
            _votings = value
            OnPropertyChanged(NameOf(Votings))
            ' UserVoting is computed from Votings, so it is announced whenever the list is
            ' replaced.
            OnPropertyChanged(NameOf(UserVoting))
        End Set
    End Property

    ''' <summary>
    ''' The user participant's vote on the selected alternative; NotVoted removes it.
    ''' </summary>
    Public Property UserVoting As BoardVoting.BoardVotingKind
        Get
            Dim voting = GetUserVoting()
            ' A stored voting maps to its kind by adding one, the inverse of
            ' BoardVoting.GetVoting. For example, stored value 0 gives kind 1 (Maybe), and no vote
            ' gives NotVoted (0).
            Return If(voting Is Nothing, BoardVoting.BoardVotingKind.NotVoted, CType(voting.Voting + 1, BoardVoting.BoardVotingKind))
        End Get
        Set(value As BoardVoting.BoardVotingKind)
            Dim employmentId = _participantMessages?.UserParticipant?.TypeItemUID
            ' Nothing changes without a selected alternative or a user employment, or when the
            ' value equals the current one. So setting the same kind twice neither adds a
            ' duplicate nor marks changes.
            If _selectedAlternative Is Nothing OrElse Not employmentId.HasValue OrElse value = UserVoting Then Return
            Dim voting = GetUserVoting()
            ' Reaching NotVoted here means the current kind differs from NotVoted, so a vote by
            ' the user exists to delete.
            If value = BoardVoting.BoardVotingKind.NotVoted Then
                _repository.AlternativeVotings.Delete(voting)
                _allVotings.Remove(voting)
            ElseIf voting Is Nothing Then
                Dim user = _participantMessages.UserParticipant
                ' Name and photo are copied from the participant so the new vote shows in Votings
                ' without a reload.
                voting = New AlternativeVoting With {.VotingUID = Guid.NewGuid(), .AlternativeUID = _selectedAlternative.AlternativeUID,
                    .EmploymentUID = employmentId.Value, .EmployeeNickname = user.TypeItemName, .EmployeeFoto = user.TypeItemFoto,
                    .Voting = BoardVoting.GetVoting(value).Value}
                _repository.AlternativeVotings.Add(voting)
                _allVotings.Add(voting)
            Else
                voting.Voting = BoardVoting.GetVoting(value).Value
                _repository.AlternativeVotings.MarkAsChanged(voting)
            End If
            ' Only the selected alternative is recounted. Votings is then rebuilt so the list and
            ' UserVoting reflect the edit.
            CountVotings(_selectedAlternative)
            SetVotings()
            HasChanges = True
            OnSaveChanges()
        End Set
    End Property

    Private Function GetUserVoting() As AlternativeVoting
        Dim employmentId = _participantMessages?.UserParticipant?.TypeItemUID
        If Not employmentId.HasValue Then Return Nothing
        ' The search covers only Votings, so the vote found always belongs to the selected
        ' alternative.
        Return _votings.FirstOrDefault(Function(x) x.EmploymentUID = employmentId.Value)
    End Function

    Public Async Sub HandleAlternativesChanged(alternatives As IEnumerable(Of MeetingAlternative))
        ' Nothing is treated as an empty list. The ids are taken before the await, so the
        ' background query does not read _alternatives.
        _alternatives = If(alternatives, {}).ToList()
        Dim ids = _alternatives.Select(Function(x) x.AlternativeUID).ToList()
        Try
            BusyOperations += 1
            ' If the query fails, _allVotings and the counts keep their previous values, although
            ' _alternatives has already been replaced.
            _allVotings = Await Task.Factory.StartNew(Function() _repository.AlternativeVotings.GetAlternativeVotings(ids).ToList())
            ' The counts are written onto the alternative objects themselves, not into this view
            ' model.
            _alternatives.ForEach(AddressOf CountVotings)
            SetVotings()
        Catch ex As Exception
            ' If the factory, the handler or the localization service is missing, the error is not
            ' reported.
            _servicesFactory?.GetExceptionHandler()?.HandleException(_servicesFactory?.GetLocalizationService()?.ErrorLoadingData, ex, NameOf(HandleAlternativesChanged))
        Finally
            BusyOperations -= 1
        End Try
    End Sub

    Public Sub HandleSelectedAlternativeChanged(alternative As MeetingAlternative)
        ' No repository call is made here. An alternative whose votes were not loaded by
        ' HandleAlternativesChanged shows an empty list.
        _selectedAlternative = alternative
        SetVotings()
    End Sub

    Private Sub SetVotings()
        Dim id = _selectedAlternative?.AlternativeUID
        ' With no selection the id is Nothing, so no vote matches and Votings becomes empty.
        Votings = New ObservableCollection(Of AlternativeVoting)(_allVotings.Where(Function(x) x.AlternativeUID = id))
    End Sub

    ''' <summary>
    ''' Votes without a statement are not counted.
    ''' </summary>
    Private Sub CountVotings(alternative As MeetingAlternative)
        ' Example: votes Ok, Ok, Vielleicht and one without a statement give VotingsOk 2,
        ' VotingsMaybe 1 and VotingsNotOk 0.
        Dim votings = _allVotings.Where(Function(x) x.AlternativeUID = alternative.AlternativeUID).ToList()
        alternative.VotingsOk = votings.Where(Function(x) x.Voting = TerminAlternativeVoting.Ok).Count()
        alternative.VotingsMaybe = votings.Where(Function(x) x.Voting = TerminAlternativeVoting.Vielleicht).Count()
        alternative.VotingsNotOk = votings.Where(Function(x) x.Voting = TerminAlternativeVoting.NichtOk).Count()
    End Sub

End Class
End Namespace
