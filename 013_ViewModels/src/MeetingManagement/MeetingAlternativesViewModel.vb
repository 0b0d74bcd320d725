' Backs the editing of the alternative dates of the currently selected meeting. A
' meeting-selection message loads that meeting's alternatives in the background, and the first one
' becomes the selected alternative. The selected alternative's start and end date and time, state
' and note are exposed as separate bindable properties, and every edit marks the entity as changed
' in the repository and triggers a save. Selection and list changes reach the nested Votings view
' model through the IAlternativeMessages events. A request counter makes sure that only the newest
' meeting load updates the list.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports Models
Imports Models.Common
Imports Models.MeetingManagement

Namespace MeetingManagement
Partial Public Class MeetingAlternativesViewModel
    Inherits AutoSaveViewModelBase
    Implements MeetingAlternativeVotingsViewModel.IAlternativeMessages


    ''' <summary>
    ''' Raised from the SelectedAlternative setter. Votings receives it because this instance is
    ''' passed to it as its IAlternativeMessages.
    ''' </summary>
    Public Event SelectedAlternativeChanged(alternative As MeetingAlternative) Implements MeetingAlternativeVotingsViewModel.IAlternativeMessages.SelectedAlternativeChanged

    Public Sub OnSelectedAlternativeChanged(alternative As MeetingAlternative)
        RaiseEvent SelectedAlternativeChanged(alternative)
    End Sub

    ''' <summary>
    ''' Only the Alternatives setter raises this, once per replaced collection. It is separate from
    ''' the public AlternativesChanged event, which fires when a property of a single alternative
    ''' changes.
    ''' </summary>
    Private Event IAlternativeMessages_AlternativesChanged(alternatives As IEnumerable(Of MeetingAlternative)) Implements MeetingAlternativeVotingsViewModel.IAlternativeMessages.AlternativesChanged

    Public Sub OnAlternativesChanged(alternatives As IEnumerable(Of MeetingAlternative))
        RaiseEvent IAlternativeMessages_AlternativesChanged(alternatives)
    End Sub

    Private _alternativeMessages As IAlternativesMessages
    Private _Votings As MeetingAlternativeVotingsViewModel
    Private _repository As IMeetingsUnitOfWork
    Private _services As Services.IServicesFactory
    Private _commands As Solrotro.ISolrotroCommandFactory


    Public ReadOnly Property Votings As MeetingAlternativeVotingsViewModel
        Get
            Return _Votings
        End Get
    End Property

    Public Sub New(repository As IMeetingsUnitOfWork, Optional services As Services.IServicesFactory = Nothing, Optional commands As Solrotro.ISolrotroCommandFactory = Nothing,
        Optional messages As MeetingAlternativesViewModel.IAlternativesMessages = Nothing)

        _repository = repository
        _services = services
        _commands = commands
        _alternativeMessages = messages

        If Not _alternativeMessages Is Nothing Then
            AddHandler _alternativeMessages.SelectedMeetingChanged, AddressOf HandleSelectedMeetingChanged
            AddHandler _alternativeMessages.ParticipantsChanged, AddressOf HandleParticipantsChanged
        End If

        ' Votings is given Me as its IAlternativeMessages, so it hears about selection and list
        ' changes made here.
        _Votings = New MeetingAlternativeVotingsViewModel(repository, services, Me, messages)
        Votings.AddListener(Me)

        ' Builds one entry per state value for selection lists. Display names come from the enum
        ' names service and are Nothing when no services factory was supplied.
        _AlternativeStates = NameValuePair(Of HumanResourcesEnums.TerminAlternativenStatus).CreateList(
         Function(s) _services?.GetEnumNamesService()?.GetName(s))
    End Sub

    Private _AlternativeStates As List(Of NameValuePair(Of HumanResourcesEnums.TerminAlternativenStatus))
    Public ReadOnly Property AlternativeStates As List(Of NameValuePair(Of HumanResourcesEnums.TerminAlternativenStatus))
        Get
            Return _AlternativeStates
        End Get
    End Property

    Private _alternatives As New ObservableCollection(Of MeetingAlternative)
    Public Property Alternatives As ObservableCollection(Of MeetingAlternative)
        Get
            Return _alternatives
        End Get
        Set(value As ObservableCollection(Of MeetingAlternative))
            ' The AlternativePropertyChanged subscription moves from the old collection to the new
            ' one, so edits to items that were dropped no longer raise AlternativesChanged.
            If Not Equals(_alternatives, value) Then
                NotifierObject.RemoveListeners(_alternatives, AddressOf AlternativePropertyChanged)
                _alternatives = value
                NotifierObject.AddListeners(_alternatives, AddressOf AlternativePropertyChanged)


                ' Loaded alternatives carry no participant count, so the last count received in
                ' HandleParticipantsChanged is copied onto each of them.
                For Each alternative In _alternatives
                    alternative.ParticipantsCount = _particpantsCount
                Next

                OnPropertyChanged(NameOf(Alternatives))

                OnAlternativesChanged(value)

                ' For an empty collection FirstOrDefault gives Nothing, which clears the selection
                ' and resets the editing properties.
                SelectedAlternative = If(value Is Nothing, Nothing, value.FirstOrDefault())
            End If
        End Set
    End Property

    Public Event AlternativesChanged()

    ' Benachrichtigung wird ausgelöst, wenn eine der Alternativen Sich ändert.
    Private Sub AlternativePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent AlternativesChanged()
    End Sub

    Private _selectedAlternative As MeetingAlternative
    Public Property SelectedAlternative As MeetingAlternative
        Get
            Return _selectedAlternative
        End Get
        Set(value As MeetingAlternative)
            ' All the editing properties read from _selectedAlternative, so each one is announced
            ' again when the selection changes.
            If Not Equals(_selectedAlternative, value) Then
                _selectedAlternative = value
                OnPropertyChanged(NameOf(SelectedAlternative))
                OnPropertyChanged(NameOf(StartDate))
                OnPropertyChanged(NameOf(StartTime))
                OnPropertyChanged(NameOf(EndDate))
                OnPropertyChanged(NameOf(EndTime))
                OnPropertyChanged(NameOf(IsAlternativeSelected))
                OnPropertyChanged(NameOf(State))
                OnPropertyChanged(NameOf(Note))
                OnPropertyChanged(NameOf(CanDeleteAlternative))

                OnSelectedAlternativeChanged(value)


            End If
        End Set
    End Property

    Public Property StartDate As Date
        Get
            Return If(_selectedAlternative?.Day, Date.Now)
        End Get
        Set(value As Date)
            ' Only the date part is compared. Picking the same day with a different time does
            ' nothing here, because time changes arrive through StartTime.
            If Not _selectedAlternative Is Nothing AndAlso _selectedAlternative.Day.Date <> value.Date Then
                _selectedAlternative.Day = AddTimeToDate(value, _selectedAlternative.Day)
                OnAlternativeChanged(NameOf(StartDate))

                ' For a single-day alternative the end moves to the new start day. Going through
                ' the EndDate setter causes a second change mark and save.
                If Not _longerThanOneDay Then
                    EndDate = AddTimeToDate(value, EndTime)
                End If
            End If
        End Set
    End Property

    Public Property StartTime As Date
        Get
            ' With no selection the date and time pickers still get a value to show.
            If Not IsAlternativeSelected Then Return Date.Now
            Return _selectedAlternative.Day
        End Get
        Set(value As Date)
            If IsAlternativeSelected Then
                ' Only the time of day is compared, so a value that differs only in its date part
                ' is ignored.
                If Not Equals(_selectedAlternative.Day.TimeOfDay, value.TimeOfDay) Then
                    _selectedAlternative.Day = AddTimeToDate(_selectedAlternative.Day, value)
                    OnAlternativeChanged(NameOf(StartTime))
                End If
            End If
        End Set
    End Property

    Public Property EndDate As Date
        Get
            If Not IsAlternativeSelected Then Return Date.Now
            Return _selectedAlternative.EndDate
        End Get
        Set(value As Date)
            ' Unlike StartDate, the value is stored whole, including its time part.
            If IsAlternativeSelected AndAlso Not Equals(_selectedAlternative.EndDate, value) Then
                _selectedAlternative.EndDate = value
                OnAlternativeChanged(NameOf(EndDate))
            End If
        End Set
    End Property

    Public Property EndTime As Date
        Get
            If Not IsAlternativeSelected Then Return Date.Now
            Return _selectedAlternative.EndDate
        End Get
        Set(value As Date)
            If IsAlternativeSelected Then
                If Not Equals(_selectedAlternative.EndDate.TimeOfDay, value.TimeOfDay) Then
                    _selectedAlternative.EndDate = AddTimeToDate(_selectedAlternative.EndDate, value)
                    OnAlternativeChanged(NameOf(EndTime))
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held only in this view model, not on the alternative. It keeps its value when the selection
    ''' changes.
    ''' </summary>
    Private _longerThanOneDay As Boolean

    Public Property LongerThanOneDay As Boolean
        Get
            Return _longerThanOneDay
        End Get
        Set(value As Boolean)
            If _longerThanOneDay <> value Then
                _longerThanOneDay = value
                OnPropertyChanged(NameOf(LongerThanOneDay))
                ' Switching back to a single day pulls the end onto the start day while keeping
                ' the end time.
                If Not value Then
                    EndDate = AddTimeToDate(StartDate, EndTime)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property IsAlternativeSelected As Boolean
        Get
            Return Not _selectedAlternative Is Nothing
        End Get
    End Property


    Public Property State As HumanResourcesEnums.TerminAlternativenStatus
        Get
            ' Nothing converts to the enum's default (zero) value.
            If Not IsAlternativeSelected Then Return Nothing
            Return _selectedAlternative.State
        End Get
        Set(value As HumanResourcesEnums.TerminAlternativenStatus)
            If IsAlternativeSelected AndAlso Not Equals(_selectedAlternative.State, value) Then
                _selectedAlternative.State = value
                OnAlternativeChanged(NameOf(State))
            End If
        End Set
    End Property

    Public Property Note As String
        Get
            Return _selectedAlternative?.Note
        End Get
        Set(value As String)
            If IsAlternativeSelected AndAlso Not Equals(_selectedAlternative.Note, value) Then
                _selectedAlternative.Note = value
                OnAlternativeChanged(NameOf(Note))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The order matters: the repository marks the entity dirty first, then bindings refresh, then
    ''' HasChanges is set so the base class's OnSaveChanges sees pending work. Callers pass the
    ''' property name explicitly.
    ''' </summary>
    Private Sub OnAlternativeChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        _repository.Alternatives.MarkAsChanged(_selectedAlternative)
        OnPropertyChanged(propertyName)
        HasChanges = True
        OnSaveChanges()
    End Sub


    Private _particpantsCount As Integer

    Public Sub HandleParticipantsChanged(participants As IEnumerable(Of Participant))
        ' A Nothing list counts as zero. The count is kept so that alternatives loaded later get
        ' the same value.
        _particpantsCount = If(participants Is Nothing, 0, participants.Count())

        For Each alternative In _alternatives
            alternative.ParticipantsCount = _particpantsCount
        Next
    End Sub

    Private Function GetAlternatives(meetingId As Guid) As IList(Of MeetingAlternative)
        ' Sorted by Day and then by MeetingName. This runs on a worker thread via
        ' LoadAlternatives.
        Return _repository.Alternatives.GetMeetingAlternatives({meetingId}) _
            .OrderBy(Function(alternative) alternative.Day).ThenBy(Function(alternative) alternative.MeetingName).ToList()

    End Function

    Private _meetingId As Guid?
    ''' <summary>
    ''' Incremented on each meeting selection. A load applies its result only while the counter
    ''' still holds the value it captured.
    ''' </summary>
    Private _loadRequest As Integer

    Public ReadOnly Property CanCreateAlternative As Boolean
        Get
            Return _meetingId.HasValue
        End Get
    End Property



#Region "Select meeting"

    ''' <summary>
    ''' Example: selecting meeting A sets the counter to 1, then selecting B sets it to 2 before A's
    ''' load finishes. A's load sees 1 ≠ 2 and skips the assignment, and this call returns early, so
    ''' _meetingId stays B's. Selecting Nothing also increments the counter, which discards any
    ''' pending load.
    ''' </summary>
    Public Async Sub HandleSelectedMeetingChanged(meeting As Meeting)
        _loadRequest += 1
        Dim request = _loadRequest
        If Not meeting Is Nothing Then
            Await LoadAlternatives(meeting.MeetingUID)
            If request <> _loadRequest Then Return
            _meetingId = meeting.MeetingUID
            OnPropertyChanged(NameOf(CanCreateAlternative))
        Else
            _meetingId = Nothing
            ' Replacing the list, rather than clearing it, runs the setter, which detaches the old
            ' listeners and clears the selection.
            Alternatives = New ObservableCollection(Of MeetingAlternative)()
            OnPropertyChanged(NameOf(CanCreateAlternative))
        End If
    End Sub

    Private Async Function LoadAlternatives(meetingId As Guid) As Task
        Dim request = _loadRequest
        Try
            BusyOperations += 1

            _services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingMeetingAlternatives)

            ' The query runs off the calling thread. The result is applied on the awaiting
            ' context.
            Dim loaded = Await Task.Factory.StartNew(Function() GetAlternatives(meetingId))
            If request = _loadRequest Then
                Alternatives = New ObservableCollection(Of MeetingAlternative)(loaded)
            End If
        Catch ex As Exception
            ' The error is reported and not rethrown. The caller still sets _meetingId if its
            ' request is current, so alternatives can be created even though the list is empty.
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingData, ex, NameOf(LoadAlternatives))
        Finally
            ' Runs on success, failure and superseded loads alike, so the busy counter and the
            ' loading notification stay balanced.
            BusyOperations -= 1
            _services?.GetLoadingNotificationService()?.EndLoading(Me)
        End Try
    End Function

#End Region

    Public ReadOnly Property CanDeleteAlternative As Boolean
        Get
            Return Not _selectedAlternative Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' The alternative is deleted in the repository before it leaves the collection and its
    ''' listener is detached. After the save, AlternativesChanged is raised and the first remaining
    ''' item, or Nothing, is selected.
    ''' </summary>
    Public Sub DeleteAlternative()
        If Not _selectedAlternative Is Nothing Then
            _repository.Alternatives.Delete(_selectedAlternative)

            _alternatives.Remove(_selectedAlternative)

            NotifierObject.RemoveListeners({_selectedAlternative}, AddressOf AlternativePropertyChanged)


            HasChanges = True
            OnSaveChanges()
            RaiseEvent AlternativesChanged()
            SelectedAlternative = _alternatives.FirstOrDefault
        End If
    End Sub

    ' Diese Methode übernimmt die ausgewählte Alternative in die Standardtermine.
    Public Sub TakeOverSelectedAlternative()
        If IsAlternativeSelected Then
            ' Passes the selected alternative to the messages object, which carries out the
            ' takeover.
            _alternativeMessages.TakeOverAlternative(_selectedAlternative)
        End If
    End Sub

    ''' <summary>
    ''' Pairs the meeting-selection event with the method that raises it.
    ''' </summary>
    Public Interface IMeetingMessages
        Event SelectedMeetingChanged(meeting As Meeting)
        Sub OnSelectedMeetingChanged(meeting As Meeting)
    End Interface

    ''' <summary>
    ''' This view model subscribes to SelectedMeetingChanged and ParticipantsChanged through this
    ''' interface and passes the same object on to Votings.
    ''' </summary>
    Public Interface IAlternativesMessages
        Inherits IMeetingMessages
        Inherits MeetingAlternativeVotingsViewModel.IParticipantMessages

        Sub TakeOverAlternative(alternative As MeetingAlternative)
    End Interface


End Class


End Namespace
