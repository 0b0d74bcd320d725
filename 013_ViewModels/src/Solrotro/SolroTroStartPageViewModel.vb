' Backs the start page: it loads the current month into the calendar and collects the current
' user's employment plus six counts (meetings, feeds, customer projects, sprints, completed and
' working tasks). GetCountData queries the repository and packs everything into a CountResult, and
' SetCountData copies that into the view model. InitializeAsync awaits the calendar, runs
' GetCountData on a separate task and then applies it. InitializeInBackground hands the same pair
' to the lazy loading service when one exists, and otherwise falls back to InitializeAsync.
Imports HumanResources.ModelsHelper
Imports Models.Common
Imports Models.Solrotro
Imports ViewModels.Services

Namespace Solrotro
''' <summary>
''' Die StartPage von Solrotro
''' </summary>
Public Class SolroTroStartPageViewModel
    Inherits AutoSaveViewModelBase

#Region "Commands"

#Region "Navigation"
#Region "Calendar"

    Public ReadOnly Property Calendar As Calendar.CalendarViewModel
#End Region
#End Region
#End Region
    Private _repository As ISolrotroUnitOfWork
    Private _services As IServicesFactory

    ''' <summary>
    ''' The repository is required, but services may be Nothing; every use of services is
    ''' null-conditional, so without them GetCountData returns Nothing and no counts or employment
    ''' are loaded.
    ''' </summary>
    Public Sub New(repository As ISolrotroUnitOfWork, viewmodelsFactory As ISolrotroViewModelsFactory, Optional services As IServicesFactory = Nothing)
        If repository Is Nothing Then Throw New ArgumentNullException("repository")
        _repository = repository
        _services = services
        Calendar = viewmodelsFactory.GetCalendarViewModel()
    End Sub

    ''' <summary>
    ''' Welchen Mitarbeiter repräsentiert dieses Model?
    ''' </summary>
    Private _employment As Models.Employees.Employment
    Public Property Employment As Models.Employees.Employment
        Get
            Return _employment
        End Get
        Private Set
            ' The guard skips notifications when the same employment is set again. The four
            ' derived properties read _employment directly, so they need their own change
            ' notifications here.
            If Equals(_employment, Value) Then Return
            _employment = Value
            OnPropertyChanged(NameOf(Employment))
            OnPropertyChanged(NameOf(IsEmploymentSet))
            OnPropertyChanged(NameOf(EmploymentName))
            OnPropertyChanged(NameOf(EmploymentShort))
            OnPropertyChanged(NameOf(EmploymentIcon))
        End Set
    End Property
    Public ReadOnly Property IsEmploymentSet As Boolean
        Get
            Return _employment IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property EmploymentName As String
        Get
            Return _employment?.EmployeeName
        End Get
    End Property
    Public ReadOnly Property EmploymentShort As String
        Get
            Return _employment?.EmployeeShortName
        End Get
    End Property
    Public ReadOnly Property EmploymentIcon As Byte()
        Get
            Return _employment?.EmployeeFoto
        End Get
    End Property

    ''' <summary>
    ''' The count properties raise no per-property change notification, so listeners must re-read
    ''' all six counts when this event fires.
    ''' </summary>
    Public Event CountsChanged(sender As Object)

    Private Sub OnCountsChanged()
        RaiseEvent CountsChanged(Me)
    End Sub

    Private _meetingsCount As Integer
    Public ReadOnly Property MeetingsCount As Integer
        Get
            Return _meetingsCount
        End Get
    End Property

    Private _feedsCount As Integer
    Public ReadOnly Property FeedsCount As Integer
        Get
            Return _feedsCount
        End Get
    End Property

    Private _customerProjectsCount As Integer
    Public ReadOnly Property CustomerProjectsCount As Integer
        Get
            Return _customerProjectsCount
        End Get
    End Property

    Private _sprintsCount As Integer
    Public ReadOnly Property SprintsCount As Integer
        Get
            Return _sprintsCount
        End Get
    End Property

    Private _completedTasksCount As Integer
    Public ReadOnly Property CompletedTasksCount As Integer
        Get
            Return _completedTasksCount
        End Get
    End Property

    Private _workingTasksCount As Integer
    Public ReadOnly Property WorkingTasksCount As Integer
        Get
            Return _workingTasksCount
        End Get
    End Property

    ''' <summary>
    ''' Die Daten-Laden
    ''' </summary>
    Private Function GetCountData() As CountResult
        ' If there are no services, no environment provider, or no employment id, the method
        ' returns Nothing. SetCountData ignores that, so earlier values stay.
        Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
        Dim sichtbarkeit = _services?.GetEnvironmentProvider()?.GetVisibilityLevel()
        If employmentId Is Nothing Then
            Return Nothing
        End If

        ' Tasks are fetched once and filtered twice below.
        Dim tasks = _repository.Tasks.GetEmploymentTasks(employmentId.Value)

        Dim result = New CountResult() With {.Employment = _repository.Employment.GetEmployment(employmentId.Value),
        .MeetingsCount = _repository.MeetingListRepository.GetCurrentEmploymentMeetings(employmentId.Value).Count}
        ' The feed window runs from three days before today to tomorrow; for example, on day 10 of
        ' a month it is day 7 to day 11.
        result.FeedsCount = _repository.Feeds.GetEmploymentFeedsOfLastDays(employmentId.Value, True, True, False, Date.Today.AddDays(-3), Date.Today.AddDays(1)).Count
        ' A missing visibility level becomes the default value of its type through
        ' GetValueOrDefault.
        result.CustomerProjectCount = _repository.CustomerProjects.GetCustomerProjects(employmentId.Value, sichtbarkeit.GetValueOrDefault(), False).Count
        result.SprintCount = _repository.Sprints.GetEmploymentSprints(employmentId.Value, Date.Today).Count
        ' Tasks in Fertig or FertigFuerTest count as completed; InVorbereitung, InArbeit and
        ' Wartend count as working. Tasks in any other state are in neither count.
        result.CompletedTaskCount = tasks.Where(Function(s) s.StateType = HumanResourcesEnums.AufgabenStatusInternals.Fertig OrElse s.StateType = HumanResourcesEnums.AufgabenStatusInternals.FertigFuerTest).Count
        result.WorkingTasksCount = tasks.Where(Function(s) s.StateType = HumanResourcesEnums.AufgabenStatusInternals.InVorbereitung OrElse s.StateType = HumanResourcesEnums.AufgabenStatusInternals.InArbeit OrElse s.StateType = HumanResourcesEnums.AufgabenStatusInternals.Wartend).Count
        Return result
    End Function
    Private Sub SetCountData(data As CountResult)
        ' No data means no changes and no CountsChanged event.
        If data Is Nothing Then Return
        ' Employment goes through its property so the bound employment properties are notified;
        ' the counts are written to fields and announced together by one CountsChanged.
        Employment = data.Employment
        _meetingsCount = data.MeetingsCount
        _feedsCount = data.FeedsCount
        _customerProjectsCount = data.CustomerProjectCount
        _sprintsCount = data.SprintCount
        _completedTasksCount = data.CompletedTaskCount
        _workingTasksCount = data.WorkingTasksCount

        OnCountsChanged()
    End Sub

    Private Class CountResult
        Public Property Employment As Models.Employees.Employment
        Public Property MeetingsCount As Integer
        Public Property FeedsCount As Integer
        Public Property CustomerProjectCount As Integer
        Public Property SprintCount As Integer
        Public Property CompletedTaskCount As Integer
        Public Property WorkingTasksCount As Integer
    End Class

    Public Async Function InitializeAsync() As Task
        Try
            ' The decrement and EndLoading in Finally keep BusyOperations and the loading
            ' notification balanced even when loading throws.
            BusyOperations += 1
            _services?.GetLoadingNotificationService()?.StartLoading(Me, Nothing)


            ' The range covers the whole current month; DaysInMonth supplies the last day, such as
            ' 30 for a 30-day month or 29 for February in a leap year.
            Await Calendar.LoadDayItems(New Date(Date.Today.Year, Date.Today.Month, 1), New Date(Date.Today.Year, Date.Today.Month, Date.DaysInMonth(Date.Today.Year, Date.Today.Month)))

            ' GetCountData runs on a task so the repository queries stay off the calling thread.
            ' SetCountData runs after the await, on the captured context when there is one.
            Dim data = Await Task.Factory.StartNew(Of CountResult)(Function() GetCountData())
            SetCountData(data)

        Catch ex As Exception
            ' Without services or an exception handler, the exception is silently dropped.
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingData, ex, NameOf(InitializeAsync))
        Finally
            BusyOperations -= 1
            _services?.GetLoadingNotificationService()?.EndLoading(Me)
        End Try
    End Function

    ''' <summary>
    ''' This is Async Sub, so callers cannot await it. In the lazy path, GetCountData is queued as
    ''' the job and SetCountData receives its result. That path does not touch BusyOperations or the
    ''' loading notification, and any exception while queuing is swallowed.
    ''' </summary>
    Public Async Sub InitializeInBackground()
        Dim lazyLoader = _services?.GetLazyLoadingService()
        If lazyLoader IsNot Nothing Then
            Try
                lazyLoader.AddLazyJobToStack(Of CountResult)(AddressOf GetCountData, AddressOf SetCountData)
                Calendar.LoadDayItemsInBackground(New Date(Date.Today.Year, Date.Today.Month, 1), New Date(Date.Today.Year, Date.Today.Month, Date.DaysInMonth(Date.Today.Year, Date.Today.Month)))
            Catch ex As Exception
            End Try
        Else
            Await InitializeAsync()
        End If
    End Sub


End Class
End Namespace
