' A search screen's state and logic for finding events, with one bindable property for each
' filter: mode, whether preparation is included, a relative time range (direction, unit, count),
' explicit from/until dates and free text. Every filter setter raises change notification only
' when the value differs, and then starts a reload without awaiting it. A reload runs the
' repository search on a background task, sorts the results and replaces Events, which in turn
' selects the first result and raises SelectedEventChanged. A version counter drops results from
' loads that a later load has overtaken. Changes to the relative range rewrite the from/until
' dates around BaseDay before the reload.
Imports System.Collections.ObjectModel
Imports ViewModels.Services
Imports Models.Events
Imports Models.Events.Search
Imports Models.Common

Namespace EventManagement.Search
Partial Public Class SearchEventViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Required; the constructor throws ArgumentNullException when it is missing.
    ''' </summary>
    Private _repository As IEventsRepository
    ''' <summary>
    ''' Optional; every use goes through null-conditional access, so without it display names, user
    ''' rights, employment id and error handling all come out as Nothing.
    ''' </summary>
    Private _services As IServicesFactory

#Region "Konstruktor"


    ''' <summary>
    ''' No load starts here, so the caller must call LoadEventsAsync. Each enum list gets its
    ''' display names from the enum-names service, and a name is Nothing when services are absent.
    ''' From and until both start at the base day, a one-day range, until RecalculateSearchTimeRange
    ''' or a range setter recomputes them.
    ''' </summary>
    Public Sub New(ByVal repository As IEventsRepository, Optional services As IServicesFactory = Nothing, Optional day As Date? = Nothing)
        MyBase.New()
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _services = services

        _SearchModes = NameValuePair(Of SearchEventMode).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s))
        _TimeRanges = NameValuePair(Of SearchEventTimeRange).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s))
        _TimeValues = NameValuePair(Of SearchEventTimeValue).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s))

        If day IsNot Nothing Then
            ' CDate unwraps the nullable date.
            _baseDay = CDate(day)
        Else
            _baseDay = Date.Today
        End If
        _searchFrom = _baseDay
        _searchUntil = _baseDay
    End Sub

#End Region

#Region "Parameter binden"


    ''' <summary>
    ''' The constructor always overwrites this initializer.
    ''' </summary>
    Private _baseDay As Date = Date.Today
    Public ReadOnly Property BaseDay As Date
        Get
            Return _baseDay
        End Get
    End Property

    Private _SearchModes As IList(Of NameValuePair(Of SearchEventMode))

    Public ReadOnly Property SearchModes As IList(Of NameValuePair(Of SearchEventMode))
        Get
            Return _SearchModes
        End Get
    End Property

    Private _selectedSearchMode As SearchEventMode = SearchEventMode.Current
    Public Property SelectedSearchMode As SearchEventMode
        Get
            Return _selectedSearchMode
        End Get
        Set
            If _selectedSearchMode <> Value Then
                _selectedSearchMode = Value
                OnPropertyChanged(NameOf(SelectedSearchMode))
                ' UseTimeRangeFilter is derived from the mode, so bindings to it must be refreshed
                ' too.
                OnPropertyChanged(NameOf(UseTimeRangeFilter))
                ' Fire-and-forget, so the setter returns before the search finishes.
                TryLoadEventsAsync()
            End If
        End Set
    End Property


    Private _includePreparing As Boolean = True
    Public Property IncludePreparing As Boolean
        Get
            Return _includePreparing
        End Get
        Set
            If _includePreparing <> Value Then
                _includePreparing = Value
                OnPropertyChanged(NameOf(IncludePreparing))
                TryLoadEventsAsync()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sent to the repository as UseTimeRange in GetSearchParameters.
    ''' </summary>
    Public ReadOnly Property UseTimeRangeFilter As Boolean
        Get
            Return _selectedSearchMode = SearchEventMode.SelectedTimeRange
        End Get
    End Property

    Private _TimeRanges As IList(Of NameValuePair(Of SearchEventTimeRange))

    Public ReadOnly Property TimeRanges As IList(Of NameValuePair(Of SearchEventTimeRange))
        Get
            Return _TimeRanges
        End Get
    End Property

    Private _selectedTimeRange As SearchEventTimeRange = SearchEventTimeRange.Next
    Public Property SelectedTimeRange As SearchEventTimeRange
        Get
            Return _selectedTimeRange
        End Get
        Set
            If _selectedTimeRange <> Value Then
                _selectedTimeRange = Value
                OnPropertyChanged(NameOf(SelectedTimeRange))
                ' The range is recomputed before loading so the search reads the new from/until.
                RecalculateSearchTimeRange()
                TryLoadEventsAsync()
            End If
        End Set
    End Property

    Private _TimeValues As IList(Of NameValuePair(Of SearchEventTimeValue))
    Public ReadOnly Property TimeValues As IList(Of NameValuePair(Of SearchEventTimeValue))
        Get
            Return _TimeValues
        End Get
    End Property

    Private _selectedTimeValue As SearchEventTimeValue = SearchEventTimeValue.Month
    Public Property SelectedTimeValue As SearchEventTimeValue
        Get
            Return _selectedTimeValue
        End Get
        Set
            If _selectedTimeValue <> Value Then
                _selectedTimeValue = Value
                OnPropertyChanged(NameOf(SelectedTimeValue))
                RecalculateSearchTimeRange()
                TryLoadEventsAsync()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Number of units for the relative range. With the defaults Next and Month, 3 gives base day
    ''' to base day plus three months once recalculated.
    ''' </summary>
    Private _timeRangeValue As Integer = 3
    Public Property TimeRangeValue As Integer
        Get
            Return _timeRangeValue
        End Get
        Set
            If Not Object.Equals(_timeRangeValue, Value) Then
                _timeRangeValue = Value
                OnPropertyChanged(NameOf(TimeRangeValue))
                RecalculateSearchTimeRange()
                TryLoadEventsAsync()
            End If
        End Set
    End Property


    Private _searchFrom As Date

    Public Property SearchFrom As Date
        Get
            Return _searchFrom
        End Get
        Set
            ' A direct edit is kept only until the range, unit or count changes next, because
            ' RecalculateSearchTimeRange then overwrites it.
            If Not Object.Equals(_searchFrom, Value) Then
                _searchFrom = Value
                OnPropertyChanged(NameOf(SearchFrom))
                TryLoadEventsAsync()
            End If
        End Set
    End Property

    Private _searchUntil As Date
    Public Property SearchUntil As Date
        Get
            Return _searchUntil
        End Get
        Set
            If Not Object.Equals(_searchUntil, Value) Then
                _searchUntil = Value
                OnPropertyChanged(NameOf(SearchUntil))
                TryLoadEventsAsync()
            End If
        End Set
    End Property



    Private _searchText As String
    Public Property SearchText As String
        Get
            Return _searchText
        End Get
        Set
            If Not Object.Equals(_searchText, Value) Then
                _searchText = Value
                OnPropertyChanged(NameOf(SearchText))
                TryLoadEventsAsync()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Anchors one end at the base day and moves the other by the count in the chosen unit. Last,
    ''' Weeks, 2 sets until to the base day and from to the base day minus 14 days. Next, Days, 5
    ''' sets from to the base day and until to the base day plus 5. AddMonths clamps to the last
    ''' valid day of the target month. Enum values not listed leave both dates unchanged. The
    ''' backing fields are written directly so the date setters do not each start a load; callers
    ''' trigger one load afterwards.
    ''' </summary>
    Public Sub RecalculateSearchTimeRange()
        Select Case _selectedTimeRange
            Case SearchEventTimeRange.Last
                _searchUntil = _baseDay
                Select Case _selectedTimeValue
                    Case SearchEventTimeValue.Days
                        _searchFrom = _searchUntil.AddDays(_timeRangeValue * -1)
                    Case SearchEventTimeValue.Month
                        _searchFrom = _searchUntil.AddMonths(_timeRangeValue * -1)
                    Case SearchEventTimeValue.Weeks
                        _searchFrom = _searchUntil.AddDays(_timeRangeValue * 7 * -1)
                End Select
            Case SearchEventTimeRange.Next
                _searchFrom = _baseDay
                Select Case _selectedTimeValue
                    Case SearchEventTimeValue.Days
                        _searchUntil = _searchFrom.AddDays(_timeRangeValue)
                    Case SearchEventTimeValue.Month
                        _searchUntil = _searchFrom.AddMonths(_timeRangeValue)
                    Case SearchEventTimeValue.Weeks
                        _searchUntil = _searchFrom.AddDays(_timeRangeValue * 7)
                End Select
        End Select


        ' Raised even when the dates did not change, so bound date pickers always resync.
        OnPropertyChanged(NameOf(SearchFrom))
        OnPropertyChanged(NameOf(SearchUntil))

    End Sub

#End Region

#Region "Events"

    Private _events As New ObservableCollection(Of SearchEventResult)

    Public Property Events As ObservableCollection(Of SearchEventResult)
        Get
            Return _events
        End Get
        Set
            If Not Object.Equals(_events, Value) Then
                _events = Value
                OnPropertyChanged(NameOf(Events))
                ' A new collection selects its first item, or Nothing when it is empty or Nothing.
                ' That raises SelectedEventChanged only if the selection actually differs.
                SelectedEvent = If(Value Is Nothing, Nothing, Value.FirstOrDefault)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Carries the new selection, possibly Nothing.
    ''' </summary>
    Public Event SelectedEventChanged(ByVal sender As Object, ByVal ev As SearchEventResult)

    Private Sub OnSelectedEventChanged()
        RaiseEvent SelectedEventChanged(Me, _selectedEvent)
    End Sub

    Private _selectedEvent As SearchEventResult

    Public Property SelectedEvent As SearchEventResult
        Get
            Return _selectedEvent
        End Get
        Set
            ' Object.Equals uses the result type's own Equals, so an equal but distinct result
            ' does not count as a change.
            If Not Object.Equals(_selectedEvent, Value) Then
                _selectedEvent = Value
                OnPropertyChanged(NameOf(SelectedEvent))
                OnPropertyChanged(NameOf(IsEventSelected))
                OnSelectedEventChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property IsEventSelected As Boolean
        Get
            ' ReferenceEquals tests for Nothing without going through any equality overload.
            Return Object.ReferenceEquals(_selectedEvent, Nothing) = False
        End Get
    End Property

#End Region

#Region "Events laden"

    Private Function GetSearchParameters() As EventSearchParameters
        ' The rights value is a nullable tuple whose first item gives business ids and third item
        ' gives department ids. Both stay Nothing when services or rights are missing.
        Dim userRights = _services?.GetEnvironmentProvider?.GetUserEmploymentRightsResolver?.GetRights
        Dim employmentId = _services?.GetEnvironmentProvider?.GetUserEmploymentId
        Return New EventSearchParameters With {
            .Day = _baseDay,
            .IncludePreparing = _includePreparing,
            .SearchRangeFrom = _searchFrom,
            .SearchRangeUntil = _searchUntil,
            .SearchText = _searchText,
            .UseTimeRange = UseTimeRangeFilter,
            .UserEmploymentId = employmentId,
            .BusinessIds = If(userRights Is Nothing, Nothing, userRights.Value.Item1),
            .DepartmentIds = If(userRights Is Nothing, Nothing, userRights.Value.Item3)
        }
    End Function

    ''' <summary>
    ''' Sorts by preparation start when preparing events are included and that start is known,
    ''' otherwise by start time. Ties are broken by id prefix, id, id suffix, state sort id and then
    ''' name, giving a stable order for equal times.
    ''' </summary>
    Private Function GetOrderedEvents(events As IEnumerable(Of SearchEventResult)) As IEnumerable(Of SearchEventResult)
        Return events.OrderBy(Function(s)
                                  If IncludePreparing AndAlso s.PreparationStart IsNot Nothing Then
                                      Return CDate(s.PreparationStart)
                                  Else
                                      Return s.StartTime
                                  End If
                              End Function).ThenBy(Function(s) s.IdPrefix) _
                                           .ThenBy(Function(s) s.Id) _
                                           .ThenBy(Function(s) s.IdSuffix) _
                                           .ThenBy(Function(s) s.StateSortId) _
                                           .ThenBy(Function(s) s.Name)
    End Function


#End Region

    ''' <summary>
    ''' When remove is True, listeners are asked to clear the chosen event instead of taking the
    ''' selected one.
    ''' </summary>
    Public Event RequestSelectEvent(ByVal sender As Object, ByVal remove As Boolean)

    Private Sub OnRequestSelectEvent(Optional ByVal remove As Boolean = False)
        RaiseEvent RequestSelectEvent(Me, remove)
    End Sub

    Public Sub SelectEvent()
        ' Nothing is raised when no event is selected.
        If IsEventSelected Then
            OnRequestSelectEvent()
        End If
    End Sub

    Public Sub SelectNoneEvent()
        OnRequestSelectEvent(True)
    End Sub


    ''' <summary>
    ''' Async Sub lets property setters start a load. LoadEventsAsync catches its own exceptions, so
    ''' nothing escapes from here.
    ''' </summary>
    Private Async Sub TryLoadEventsAsync()
        Await LoadEventsAsync()
    End Sub

    ''' <summary>
    ''' Increases once per load; only the load holding the latest number may publish its results.
    ''' </summary>
    Private _loadVersion As Integer

    Public Async Function LoadEventsAsync() As System.Threading.Tasks.Task
        Try
            ' The counter is incremented before the first await. If load 1 finishes after load 2
            ' has started, its version 1 no longer matches 2, and its results are dropped.
            _loadVersion += 1
            Dim version As Integer = _loadVersion
            ' Incremented for every load and decremented in Finally, so errors and dropped results
            ' still balance the count.
            BusyOperations += 1
            ' GetSearchParameters runs inside the background task, so it reads the filter fields
            ' when the task runs rather than when the load was requested.
            Dim events As IList(Of SearchEventResult) = Await System.Threading.Tasks.Task.Factory.StartNew(Function() _repository.SearchEvents(GetSearchParameters))
            If version = _loadVersion Then Me.Events = New ObservableCollection(Of SearchEventResult)(GetOrderedEvents(events))
        Catch ex As Exception
            ' The error goes to the exception handler with a localized message. Without services
            ' it is dropped without any notice.
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingEvents, ex, NameOf(LoadEventsAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
