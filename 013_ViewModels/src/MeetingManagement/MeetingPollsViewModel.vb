' Edits the polls of one meeting as a three-level master-detail view: polls, the options of the
' selected poll, and the votes of the selected option. Loading fetches polls, then options by poll
' IDs, then votes by option IDs, and keeps the full option and vote lists in _allOptions and
' _allVotes. Selecting a poll filters the options, and selecting an option filters the votes; each
' collection setter picks its first item, so one selection change runs down all levels. Edits and
' create/delete calls update both the unit of work and the local lists, then set HasChanges and
' call OnSaveChanges. CreateNewPoll does nothing until a load call has set MeetingUID.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.MeetingManagement
Imports ViewModels.Services

Namespace MeetingManagement
Public Class MeetingPollsViewModel
    Inherits AutoSaveViewModelBase


    Private _repository As IMeetingsUnitOfWork
    Private _exceptionHandler As IExceptionHandler

#Region "Poll selection"
    Private _meetingUID As Guid
    ''' <summary>
    ''' Set only by the load methods. It raises a change for CanCreatePoll because that property
    ''' depends on this value.
    ''' </summary>
    Private Property MeetingUID As Guid
        Get
            Return _meetingUID
        End Get
        Set(value As Guid)
            If _meetingUID <> value Then
                _meetingUID = value
                OnPropertyChanged(NameOf(CanCreatePoll))
            End If
        End Set
    End Property

    Private _methods As IEnumerable(Of NameValuePair(Of Terminabstimmungsmethoden)) = New List(Of NameValuePair(Of Terminabstimmungsmethoden))
    Public ReadOnly Property Methods As IEnumerable(Of NameValuePair(Of Terminabstimmungsmethoden))
        Get
            Return _methods
        End Get
    End Property

    Private _polls As New ObservableCollection(Of MeetingPoll)
    Public Property Polls As ObservableCollection(Of MeetingPoll)
        Get
            Return _polls
        End Get
        Set(value As ObservableCollection(Of MeetingPoll))
            If Equals(_polls, value) Then Return
            _polls = value
            OnPropertyChanged(NameOf(Polls))
            ' Selecting the first poll, or Nothing for an empty or null collection, runs
            ' SetOptions and then SetVotes. The whole detail view is rebuilt for the new list.
            SelectedPoll = value?.FirstOrDefault()
        End Set
    End Property

    Private _selectedPoll As MeetingPoll
    Public Property SelectedPoll As MeetingPoll
        Get
            Return _selectedPoll
        End Get
        Set(value As MeetingPoll)
            If Equals(_selectedPoll, value) Then Return
            _selectedPoll = value
            OnPropertyChanged(NameOf(SelectedPoll))
            OnPropertyChanged(NameOf(PollName))
            OnPropertyChanged(NameOf(PollSortId))
            OnPropertyChanged(NameOf(PollMethod))
            OnPropertyChanged(NameOf(IsPollSelected))
            ' SetOptions must run after _selectedPoll is assigned, because it filters by that
            ' poll's PollUID.
            SetOptions()
        End Set
    End Property

    Public ReadOnly Property IsPollSelected As Boolean
        Get
            Return _selectedPoll IsNot Nothing
        End Get
    End Property

    Public Property PollName As String
        Get
            Return _selectedPoll?.Name
        End Get
        Set(value As String)
            ' The value goes through GetCuttedString with 50 before the comparison. The equality
            ' check and the stored name therefore use the same processed text.
            value = GetCuttedString(value, 50)
            If _selectedPoll Is Nothing OrElse String.Equals(_selectedPoll.Name, value) Then Return
            _selectedPoll.Name = value
            OnPollChanged(NameOf(PollName))
        End Set
    End Property

    Public Property PollSortId As Integer
        Get
            Return If(_selectedPoll?.SortId, 0)
        End Get
        Set(value As Integer)
            If _selectedPoll Is Nothing OrElse _selectedPoll.SortId = value Then Return
            _selectedPoll.SortId = value
            OnPollChanged(NameOf(PollSortId))
        End Set
    End Property

    Public Property PollMethod As Terminabstimmungsmethoden
        Get
            ' Falls back to Umfrage when no poll is selected. New polls are created with
            ' SingleChoice instead.
            Return If(_selectedPoll?.Method, Terminabstimmungsmethoden.Umfrage)
        End Get
        Set(value As Terminabstimmungsmethoden)
            If _selectedPoll Is Nothing OrElse _selectedPoll.Method = value Then Return
            _selectedPoll.Method = value
            OnPollChanged(NameOf(PollMethod))
        End Set
    End Property


    ''' <summary>
    ''' Callers pass the property name explicitly. The unit of work is told about the change before
    ''' HasChanges and OnSaveChanges run.
    ''' </summary>
    Private Sub OnPollChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        _repository.Polls.MarkAsChanged(_selectedPoll)
        OnPropertyChanged(propertyName)
        HasChanges = True
        OnSaveChanges()
    End Sub

#End Region

    ''' <summary>
    ''' Carries all three query results out of GetPollData, so that method can run on a worker task.
    ''' The caller then assigns the fields together.
    ''' </summary>
    Private Class PollData
        Public AllOptions As List(Of PollOption)
        Public AllVotes As List(Of PollVote)
        Public Polls As ObservableCollection(Of MeetingPoll)
    End Class

#Region "Option selection"

    Private _allOptions As List(Of PollOption)

    Private Sub SetOptions()
        If _selectedPoll Is Nothing OrElse _allOptions Is Nothing Then
            PollOptions = New ObservableCollection(Of PollOption)
            Return
        End If
        ' The lazy Where is consumed at once by the ObservableCollection constructor, which fills
        ' a new collection. Later additions to _allOptions show up only if they are also added to
        ' _pollOptions, as CreateNewOption does.
        Dim list = _allOptions.Where(Function(x) x.PollUID = _selectedPoll.PollUID)
        PollOptions = New ObservableCollection(Of PollOption)(list)
    End Sub

    Private _pollOptions As New ObservableCollection(Of PollOption)
    Public Property PollOptions As ObservableCollection(Of PollOption)
        Get
            Return _pollOptions
        End Get
        Set(value As ObservableCollection(Of PollOption))
            If Equals(_pollOptions, value) Then Return
            _pollOptions = value
            OnPropertyChanged(NameOf(PollOptions))
            ' Picking the first option triggers SetVotes. A poll with no options leaves
            ' SelectedOption as Nothing and the vote list empty.
            SelectedOption = value?.FirstOrDefault()
        End Set
    End Property

    Private _selectedOption As PollOption
    Public Property SelectedOption As PollOption
        Get
            Return _selectedOption
        End Get
        Set(value As PollOption)
            If Equals(_selectedOption, value) Then Return
            _selectedOption = value
            OnPropertyChanged(NameOf(SelectedOption))
            OnPropertyChanged(NameOf(IsOptionSelected))
            OnPropertyChanged(NameOf(OptionColor))
            OnPropertyChanged(NameOf(OptionInfo))
            OnPropertyChanged(NameOf(OptionName))
            OnPropertyChanged(NameOf(OptionSortId))
            SetVotes()
        End Set
    End Property

    Public ReadOnly Property IsOptionSelected As Boolean
        Get
            Return _selectedOption IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when no option is selected. New options are created with Color -1.
    ''' </summary>
    Public Property OptionColor As Integer
        Get
            Return If(_selectedOption?.Color, 0)
        End Get
        Set(value As Integer)
            If _selectedOption Is Nothing OrElse _selectedOption.Color = value Then Return
            _selectedOption.Color = value
            OnOptionChanged(NameOf(OptionColor))
        End Set
    End Property

    Public Property OptionInfo As String
        Get
            Return _selectedOption?.Info
        End Get
        Set(value As String)
            If _selectedOption Is Nothing OrElse String.Equals(_selectedOption.Info, value) Then Return
            _selectedOption.Info = value
            OnOptionChanged(NameOf(OptionInfo))
        End Set
    End Property

    Public Property OptionName As String
        Get
            Return _selectedOption?.Name
        End Get
        Set(value As String)
            value = GetCuttedString(value, 50)
            If _selectedOption Is Nothing OrElse String.Equals(_selectedOption.Name, value) Then Return
            _selectedOption.Name = value
            OnOptionChanged(NameOf(OptionName))
        End Set
    End Property

    Public Property OptionSortId As Integer
        Get
            Return If(_selectedOption?.SortId, 0)
        End Get
        Set(value As Integer)
            If _selectedOption Is Nothing OrElse _selectedOption.SortId = value Then Return
            _selectedOption.SortId = value
            OnOptionChanged(NameOf(OptionSortId))
        End Set
    End Property

    Private Sub OnOptionChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        _repository.PollOptions.MarkAsChanged(_selectedOption)
        OnPropertyChanged(propertyName)
        HasChanges = True
        OnSaveChanges()
    End Sub

#End Region

#Region "Voting"

    Private _allVotes As List(Of PollVote)

    Private Sub SetVotes()
        If _selectedOption Is Nothing OrElse _allVotes Is Nothing Then
            Votes = New ObservableCollection(Of PollVote)
            Return
        End If
        ' Filters the cached votes for the selected option only. Votes are not edited here; they
        ' are only removed when their option or poll is deleted.
        Dim list = _allVotes.Where(Function(x) x.OptionUID = _selectedOption.OptionUID)
        Votes = New ObservableCollection(Of PollVote)(list)
    End Sub

    Private _votes As New ObservableCollection(Of PollVote)
    Public Property Votes As ObservableCollection(Of PollVote)
        Get
            Return _votes
        End Get
        Set(value As ObservableCollection(Of PollVote))
            If Equals(_votes, value) Then Return
            _votes = value
            OnPropertyChanged(NameOf(Votes))
        End Set
    End Property

#End Region

    ''' <summary>
    ''' A repository is required. exceptionHandler may be Nothing because every use goes through the
    ''' ?. operator.
    ''' </summary>
    Public Sub New(repository As IMeetingsUnitOfWork, exceptionHandler As IExceptionHandler, enumNamesService As IEnumNamesService)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _exceptionHandler = exceptionHandler
        _methods = NameValuePair(Of Terminabstimmungsmethoden).CreateList(Function(x) enumNamesService.GetName(x), Function(x) CInt(x.Value))
    End Sub

    Public ReadOnly Property CanCreatePoll As Boolean
        Get
            Return _meetingUID <> Guid.Empty
        End Get
    End Property

    Public Sub CreateNewPoll()
        If _meetingUID = Guid.Empty Then Return
        ' The new sort ID is one past the highest existing SortId, or 1 when there are no polls.
        ' For example, existing SortIds 1 and 3 give 4.
        Dim newSortId = If(If(_polls?.Count, 0) = 0, 1, _polls.Max(Function(x) x.SortId) + 1)
        Dim poll As New MeetingPoll With {.MeetingUID = _meetingUID,
                .Method = Terminabstimmungsmethoden.SingleChoice,
                .Name = "Neue Abstimmung",
                .PollUID = Guid.NewGuid(),
                .SortId = newSortId}
        _repository.Polls.Add(poll)
        _polls.Add(poll)
        HasChanges = True
        OnSaveChanges()
        ' The poll is selected last, after it is in _polls. SetOptions then finds no options for
        ' the new PollUID and shows an empty list.
        SelectedPoll = poll
    End Sub

    Public Sub DeleteSelectedPoll()
        If _selectedPoll Is Nothing Then Return
        _repository.Polls.Delete(_selectedPoll)
        ' Gets this poll's options from the cache so each can be deleted in the unit of work.
        ' ToList fixes the set before the loop.
        Dim theOptions = If(_allOptions Is Nothing, New PollOption() {}, _allOptions.Where(Function(x) x.PollUID = _selectedPoll.PollUID)).ToList()
        For Each opt In theOptions
            _repository.PollOptions.Delete(opt)
        Next
        ' Option IDs still come from _allOptions, because the deleted options are not removed from
        ' that list. The lambdas read the _selectedPoll field when enumerated, so the vote loop
        ' must run before SelectedPoll is reassigned.
        Dim theOptionIDs = If(_allOptions Is Nothing, New Guid() {}, _allOptions.Where(Function(x) x.PollUID = _selectedPoll.PollUID).Select(Function(x) x.OptionUID))
        Dim theVotes = If(_allVotes Is Nothing, New PollVote() {}, _allVotes.Where(Function(x) theOptionIDs.Contains(x.OptionUID)))
        For Each vote In theVotes
            _repository.PollVotes.Delete(vote)
        Next
        ' Removing the poll from _polls does not change the selection. SelectedPoll is reset
        ' explicitly below to the first remaining poll or Nothing, which clears the options and
        ' votes.
        _polls.Remove(_selectedPoll)
        HasChanges = True
        OnSaveChanges()
        SelectedPoll = _polls?.FirstOrDefault()
    End Sub

    Public Sub CreateNewOption()
        If _selectedPoll Is Nothing Then Return
        ' Sort IDs are counted only among the selected poll's options. For example, options with
        ' SortIds 2 and 5 give 6.
        Dim newSortId = If(If(_pollOptions?.Count, 0) = 0, 1, _pollOptions.Max(Function(x) x.SortId) + 1)
        Dim opt As New PollOption With {.Color = -1,
                .Name = "Neue Option",
                .OptionUID = Guid.NewGuid(),
                .PollUID = _selectedPoll.PollUID,
                .SortId = newSortId}
        _repository.PollOptions.Add(opt)
        ' _allOptions is Nothing if no load has run yet. The option is added to both the cache and
        ' the visible list so a later SetOptions call still finds it.
        If _allOptions Is Nothing Then _allOptions = New List(Of PollOption)()
        _allOptions.Add(opt)
        _pollOptions.Add(opt)
        HasChanges = True
        OnSaveChanges()
        SelectedOption = opt
    End Sub

    Public Sub DeleteSelectedOption()
        If _selectedOption Is Nothing Then Return
        _repository.PollOptions.Delete(_selectedOption)
        ' Lazily evaluated, but the loop below runs while _selectedOption still holds the option
        ' being deleted.
        Dim theVotes = If(_allVotes Is Nothing, New PollVote() {}, _allVotes.Where(Function(x) x.OptionUID = _selectedOption.OptionUID))
        For Each vote In theVotes
            _repository.PollVotes.Delete(vote)
        Next
        _allOptions?.Remove(_selectedOption)
        _pollOptions.Remove(_selectedOption)
        HasChanges = True
        OnSaveChanges()
        ' Selects the first remaining option, or Nothing, which reloads or clears the vote list.
        SelectedOption = _pollOptions?.FirstOrDefault()
    End Sub

#Region "Load and save data"

    Public Sub LoadPolls(meetingId As Guid)
        ' MeetingUID is set before the query, so CanCreatePoll reflects the new meeting even if
        ' loading fails.
        MeetingUID = meetingId
        Try
            Dim data = GetPollData(meetingId)
            _allOptions = data.AllOptions
            _allVotes = data.AllVotes
            ' Polls is assigned after the caches, because its setter selects a poll and SetOptions
            ' reads _allOptions.
            Polls = data.Polls
        Catch ex As Exception
            ' On failure the lists are reset to empty and the exception is rethrown to the caller.
            ' The async variant reports the exception instead.
            _allOptions = New List(Of PollOption)
            _allVotes = New List(Of PollVote)
            Polls = New ObservableCollection(Of MeetingPoll)
            Throw ex
        End Try
    End Sub

    Private Function GetPollData(meetingId As Guid) As PollData
        ' Polls are ordered by SortId, then by Name. pollIDs and optionIds are lazy projections
        ' over the materialized lists and are enumerated by the next queries.
        Dim polls = _repository.Polls.GetMeetingPolls(meetingId).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList()
        Dim pollIDs = polls.Select(Function(x) x.PollUID)
        Dim options = _repository.PollOptions.GetPollOptions(pollIDs).ToList()
        Dim optionIds = options.Select(Function(x) x.OptionUID)
        Dim votes = _repository.PollVotes.GetOptionVotes(optionIds).ToList()
        Return New PollData With {.AllOptions = options,
                 .AllVotes = votes,
                 .Polls = New ObservableCollection(Of MeetingPoll)(polls)}
    End Function

    Public Async Function LoadPollsAsync(meetingId As Guid) As Task
        MeetingUID = meetingId
        Try
            IsBusy = True
            ' The three queries run on a task. The caches and Polls are assigned after the Await,
            ' in the same order as LoadPolls.
            Dim data = Await Task.Factory.StartNew(Function() GetPollData(meetingId))
            _allOptions = data.AllOptions
            _allVotes = data.AllVotes
            Polls = data.Polls
        Catch ex As Exception
            ' Errors go to the exception handler and are not rethrown. With no handler, the
            ' failure is only visible as empty lists.
            _exceptionHandler?.HandleException("Fehler beim Laden der Abstimmungen", ex, "LoadPollsAsync")
            _allOptions = New List(Of PollOption)
            _allVotes = New List(Of PollVote)
            Polls = New ObservableCollection(Of MeetingPoll)
        Finally
            IsBusy = False
        End Try
    End Function

    Private Sub VMPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' When HasChanges is reported as False, the pending change tracking of all three
        ' repositories is discarded.
        If e.PropertyName = NameOf(HasChanges) AndAlso HasChanges = False Then
            _repository.Polls.ClearChanges()
            _repository.PollOptions.ClearChanges()
            _repository.PollVotes.ClearChanges()
        End If
    End Sub

    Public Async Function SaveChangesAsync() As Task
        Try
            IsBusy = True
            ' SaveChanges runs on a task. HasChanges is cleared only when the save succeeds, so a
            ' failed save leaves the changes pending.
            Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
            HasChanges = False
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Speichern der Daten", ex, "SaveChangesAsync")
        Finally
            IsBusy = False
        End Try
    End Function

#End Region


End Class
End Namespace
