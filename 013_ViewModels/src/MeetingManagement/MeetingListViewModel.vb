Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.MeetingManagement
Imports ViewModels.Services

Namespace MeetingManagement
    ''' <summary>
    ''' The meeting center's list: every meeting up to FilterUntil in the selected states,
    ''' categories and groups, or those of a linked customer project or sprint. Selecting one
    ''' raises SelectedMeetingChanged.
    ''' </summary>
    Public Class MeetingListViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Shows meetings through one load path. LoadFilterAsync fills the state, category and
        ''' group lists on a background task and rebuilds each list so that earlier deselections are
        ''' kept. GetFilter then turns the selected entries, FilterUntil and the user's employment
        ''' id into a MeetingListFilter. LoadAsync fetches the matching meetings in the background,
        ''' orders them by Day and moves the selection back to the same MeetingUID. InitializeAsync
        ''' loads only the filter lists, so a meeting load run before them sends empty state,
        ''' category and group lists. BusyOperations counts the loads that are running.
        ''' </summary>
        Private ReadOnly _repository As IMeetingsUnitOfWork

        ''' <summary>
        ''' Raised from the SelectedMeeting setter after PropertyChanged, including with Nothing
        ''' when a reload no longer contains the selected meeting.
        ''' </summary>
        Public Event SelectedMeetingChanged(sender As Object, meeting As ListMeeting)

        ''' <summary>
        ''' services may be Nothing, and then the ?. chain in GetFilter leaves EmploymentID as
        ''' Nothing.
        ''' </summary>
        Public Sub New(repository As IMeetingsUnitOfWork, Optional services As IServicesFactory = Nothing)
            _repository = repository
            SetServices(services)
        End Sub

        ''' <summary>
        ''' Set once when the instance is created: one month after that day. AddMonths falls back to
        ''' the last day of the target month when that month is shorter.
        ''' </summary>
        Private _filterUntil As Date = Date.Today.AddMonths(1)
        Public Property FilterUntil As Date
            Get
                Return _filterUntil
            End Get
            Set(value As Date)
                ' An equal value returns before the change notification, so rebinding the same
                ' date does not raise PropertyChanged.
                If _filterUntil = value Then Return
                _filterUntil = value
                OnPropertyChanged()
            End Set
        End Property

        Public Property States As New SelectableCollection(Of State)
        Public Property Categories As New SelectableCollection(Of Category)
        Public Property Groups As New SelectableCollection(Of Group)

        Private _meetings As New ObservableCollection(Of ListMeeting)
        Public Property Meetings As ObservableCollection(Of ListMeeting)
            Get
                Return _meetings
            End Get
            Private Set(value As ObservableCollection(Of ListMeeting))
                _meetings = value
                OnPropertyChanged()
            End Set
        End Property

        Private _selectedMeeting As ListMeeting
        Public Property SelectedMeeting As ListMeeting
            Get
                Return _selectedMeeting
            End Get
            Set(value As ListMeeting)
                ' Equals(Object, Object) compares references unless ListMeeting overrides Equals.
                ' The reload in LoadAsync builds new instances, so it raises the event even when
                ' the same meeting stays selected.
                If Equals(_selectedMeeting, value) Then Return
                _selectedMeeting = value
                OnPropertyChanged()
                RaiseEvent SelectedMeetingChanged(Me, value)
            End Set
        End Property

        Public Function InitializeAsync() As Task
            Return LoadFilterAsync()
        End Function

        ''' <summary>
        ''' Loads the meeting states, categories and groups to filter by; an entry selected before
        ''' stays selected, a new one starts selected.
        ''' </summary>
        Public Async Function LoadFilterAsync() As Task
            Try
                ' The increment sits inside Try, so Finally always decrements it, even when a
                ' repository call throws.
                BusyOperations += 1
                ' All three lookups run in one background task and come back as a tuple. If any of
                ' them throws, none of the three lists is replaced.
                Dim lists = Await Task.Run(Function() Tuple.Create(_repository.States.GetStates(StatuswerteTypen.Termin, False).ToList(),
                                                                   _repository.Categories.GetCategories(KategorieTypen.Meeting).ToList(),
                                                                   _repository.Groups.GetGroups(GruppeTypen.Meeting).ToList()))
                States = KeepSelection(States, lists.Item1, Function(s) s.StateUID)
                Categories = KeepSelection(Categories, lists.Item2, Function(c) c.CategoryUID)
                Groups = KeepSelection(Groups, lists.Item3, Function(g) g.GroupUID)
                ' The three list properties are auto-properties, and their setters raise nothing,
                ' so the bindings are told here after all three are replaced.
                OnPropertyChanged(NameOf(States))
                OnPropertyChanged(NameOf(Categories))
                OnPropertyChanged(NameOf(Groups))
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingFilters)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Example: if the current list has A selected and B deselected and the load returns A, B
        ''' and C, the result is A on, B off and C on. Entries that are not reloaded drop out. On
        ''' the first load the current list is empty, so everything starts selected.
        ''' </summary>
        Private Shared Function KeepSelection(Of T)(current As SelectableCollection(Of T), loaded As IEnumerable(Of T), getId As Func(Of T, Guid)) As SelectableCollection(Of T)
            Dim deselected = current.Where(Function(s) Not s.IsSelected).Select(Function(s) getId(s.SelectableObject)).ToList()
            Return New SelectableCollection(Of T)(loaded, Function(item) Not deselected.Contains(getId(item)))
        End Function

        Public Function LoadMeetingsAsync() As Task
            Return LoadAsync(GetFilter())
        End Function

        ''' <summary>
        ''' A team has no meeting filter of its own; its meetings are those of the standard filter.
        ''' </summary>
        Public Function LoadMeetingsAsync(linkTyp As MeetingLinkTyps, linkUID As Guid) As Task
            Dim filter = GetFilter()
            ' The two checks are independent. Any other link type sends the standard filter
            ' unchanged.
            If linkTyp = MeetingLinkTyps.CustomerProject Then filter.CustomerProjectUID = linkUID
            If linkTyp = MeetingLinkTyps.Sprint Then filter.SprintUID = linkUID
            Return LoadAsync(filter)
        End Function

        Private Function GetFilter() As MeetingListFilter
            ' A new filter is built on every call from the selections at that moment, on the
            ' caller's thread, before the background work starts.
            Return New MeetingListFilter With {
                .EndDate = _filterUntil,
                .States = States.GetSelectedItems().Select(Function(s) s.StateUID).ToList(),
                .Categories = Categories.GetSelectedItems().Select(Function(c) c.CategoryUID).ToList(),
                .Groups = Groups.GetSelectedItems().Select(Function(g) g.GroupUID).ToList(),
                .EmploymentID = ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentId()}
        End Function

        ''' <summary>
        ''' The selection stays on the same meeting where the new list still holds it.
        ''' </summary>
        Private Async Function LoadAsync(filter As MeetingListFilter) As Task
            Try
                BusyOperations += 1
                ' The id is captured before Meetings is replaced, because the selected instance is
                ' not in the new list.
                Dim selectedId = _selectedMeeting?.MeetingUID
                Meetings = New ObservableCollection(Of ListMeeting)(Await Task.Run(Function() _repository.MeetingListRepository.GetMeetings(filter).OrderBy(Function(m) m.Day).ToList()))
                ' With no earlier selection, or when the meeting is gone, FirstOrDefault gives
                ' Nothing. That clears the selection and raises SelectedMeetingChanged with
                ' Nothing. If the load throws, Meetings and the selection stay unchanged.
                SelectedMeeting = _meetings.FirstOrDefault(Function(m) selectedId.HasValue AndAlso m.MeetingUID = selectedId.Value)
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingMeetingData)
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class
End Namespace
