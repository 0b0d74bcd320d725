' Loads the businesses allowed by a filter, finds plan bookings between StartDate and EndDate that
' the day-change calculator flags as wrong, and saves the corrected dates. Callers run
' InitializeAsync first to fill Businesses, then GetTimesToChangeAync to build a Guid-to-Date map,
' then CorrectTimesAsync to save that map. The map is shared between the last two steps, and its
' size drives TimesToChangeCount and CanCorrectTimes. Repository work runs on background tasks.
' Failures go to the optional exception handler instead of reaching the caller.
Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports Models.DayChange
Imports HumanResourcesEnums
Imports ViewModels.Services

Namespace DayChange
Partial Public Class DayChangeViewModel
    Inherits ViewModelBase

    Private _repository As IDayChangeUnitOfWork
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    Private _filteredBusinesses As IEnumerable(Of Guid)
    ''' <summary>
    ''' The default range covers the whole calendar year in which the view model is created, from
    ''' January 1 to December 31.
    ''' </summary>
    Private _startDate As Date = New Date(Date.Today.Year, 1, 1)
    Private _endDate As Date = New Date(Date.Today.Year, 12, 31)

    Private _businesses As New ObservableCollection(Of Business)

    Public Property StartDate As Date
        Get
            Return _startDate
        End Get
        Set(value As Date)
            If Object.Equals(_startDate, value) Then Return
            _startDate = value

            OnPropertyChanged(NameOf(StartDate))
        End Set
    End Property

    Public Property EndDate As Date
        Get
            Return _endDate
        End Get
        Set(value As Date)
            If Object.Equals(_endDate, value) Then Return
            _endDate = value

            OnPropertyChanged(NameOf(EndDate))
        End Set
    End Property

    Public Property Businesses As ObservableCollection(Of Business)
        Get
            Return _businesses
        End Get
        Set(value As ObservableCollection(Of Business))
            If Object.Equals(_businesses, value) Then Return
            _businesses = value

            OnPropertyChanged(NameOf(Businesses))
        End Set
    End Property

    ''' <summary>
    ''' Filled by GetTimesToChangeAync and passed unchanged to ChangePlanBookingDates; it stays
    ''' Nothing until the first successful search.
    ''' </summary>
    Private _timesToChange As Dictionary(Of Guid, Date)
    Private _timesToChangeCount As Integer
    Public Property TimesToChangeCount() As Integer
        Get
            Return _timesToChangeCount
        End Get
        Private Set(ByVal value As Integer)
            ' The setter also raises CanCorrectTimes, because that property depends on the pending
            ' map, and it does nothing when the value is unchanged.
            If _timesToChangeCount <> value Then
                _timesToChangeCount = value
                OnPropertyChanged(NameOf(TimesToChangeCount))
                OnPropertyChanged(NameOf(CanCorrectTimes))
            End If
        End Set
    End Property

    Public ReadOnly Property CanCorrectTimes As Boolean
        Get
            ' This is false before any search, when the map is empty, and while the busy count is
            ' nonzero.
            Return If(_timesToChange Is Nothing, False, _timesToChange.Count > 0) AndAlso
                IsNotBusy
        End Get
    End Property

    Public Sub New(repository As IDayChangeUnitOfWork, filteredBusinesses As IEnumerable(Of Guid),
                   Optional exceptionHandler As IExceptionHandler = Nothing,
                   Optional localizationService As IViewModelStringsService = Nothing)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        ' A null filter becomes an empty array, so the repository call never receives Nothing.
        _filteredBusinesses = If(filteredBusinesses, (New Guid() {}))

    End Sub

    Public Async Function InitializeAsync() As Task
        Businesses = Await LoadBusinessesAsync()
    End Function

    Private Async Function LoadBusinessesAsync() As Task(Of ObservableCollection(Of Business))
        Try
            ' The busy count goes up before the background work and comes down in Finally, so it
            ' stays balanced even when loading throws.
            BusyOperations += 1
            Return Await Task.Factory.StartNew(Function() New ObservableCollection(Of Business)(_repository.Business.GetBusinesses(_filteredBusinesses)))
        Catch ex As Exception
            ' Both services are optional. Without a handler the error is swallowed, and an empty
            ' list replaces Businesses.
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingBusinesses, ex, "LoadBusinessesAsync")
            Return New ObservableCollection(Of Business)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Public Async Function GetTimesToChangeAync() As Task
        Try
            _timesToChange = Await Task.Factory.StartNew(Function()
                                                             Dim hours = _businesses.Select(Function(b) New With {b.BusinessUID, b.DayChangeTime, b.DayChangeTyp})
                                                             ' The calculator gets each business's day-change
                                                             ' time and type, keyed by BusinessUID. A duplicate
                                                             ' BusinessUID makes ToDictionary throw; the Catch
                                                             ' reports it and _timesToChange keeps its previous
                                                             ' value.
                                                             Dim hoursDictionary = hours.ToDictionary(Function(s) s.BusinessUID, Function(s) Tuple.Create(s.DayChangeTime, s.DayChangeTyp))
                                                             ' The lambda reads _startDate and _endDate when the
                                                             ' task runs, so date changes made before this call
                                                             ' are used.
                                                             Return (New DayChangeCalculator().GetWrongPlans(_repository.Times.GetTimes(_businesses.Select(Function(s) s.BusinessUID), _startDate, _endDate, True), hoursDictionary))
                                                         End Function)
            ' This is reached only on success, so a failed search leaves the count as it was.
            TimesToChangeCount = _timesToChange.Count

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingTimes, ex, "GetTimesToChangeAync")
        End Try

    End Function

    Public Async Function CorrectTimesAsync() As Task
        Try

            BusyOperations += 1
            Await Task.Factory.StartNew(Sub()
                                            ' The whole pending map is written in one repository
                                            ' call and kept afterwards, so the count still
                                            ' reflects the last search.
                                            _repository.Times.ChangePlanBookingDates(_timesToChange)
                                        End Sub)
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorChangingTimes, ex, "CorrectTimesAsync")
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
