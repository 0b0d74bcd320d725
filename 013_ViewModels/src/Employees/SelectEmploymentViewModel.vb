' Drives a two-step picker for employments: the user picks a source type, then a concrete source
' (business, department, team, customer project or meeting), and the employments for that source
' are loaded. Source lists for all types are fetched together on a background task and cached in
' private fields. They are based on the current user's employment or, when LoadForign is on, on
' the filter resolver's businesses and departments. Property setters chain the rest: changing
' SelectedSourceTyp rebuilds Sources, which selects its first item, which reloads Employments. The
' constructor only builds the type list, so callers must invoke the public LoadSourcesAsync to
' fill the caches.
Imports Models.Common
Imports Models.Assignment
Imports Models.CustomerManagement
Imports Models.Employees
Imports Models.Organization
Imports ViewModels.Services

Namespace Employees

    Partial Public Class SelectEmploymentViewModel
        Inherits ViewModelBase

        Private _repository As ISelectEmploymentUnitOfWork
        Private _services As IServicesFactory
        ''' <summary>
        ''' Backs LoadForign and is read directly by the business and department builders while they
        ''' run on the background task.
        ''' </summary>
        Private _loadForign As Boolean

        ''' <summary>
        ''' Rejects missing dependencies up front. The optional flag is stored without starting a
        ''' reload, unlike the LoadForign setter.
        ''' </summary>
        Public Sub New(repository As ISelectEmploymentUnitOfWork, services As IServicesFactory, Optional loadForeign As Boolean = False)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
            _repository = repository
            _services = services
            _loadForign = loadForeign

            ' Runs after the field initializers, so it replaces the empty SourceTyps collection
            ' created where the field is declared.
            LoadSourceTyps()
        End Sub

        Public Property LoadForign As Boolean
            Get
                Return _loadForign
            End Get
            Set(ByVal value As Boolean)
                If _loadForign <> value Then
                    _loadForign = value
                    OnPropertyChanged(NameOf(LoadForign))
                    ' The flag changes which businesses and departments are offered, so every
                    ' cached source list is fetched again. The call is fire-and-forget.
                    TryLoadSources()
                End If
            End Set
        End Property

        Private _employments As New SelectableCollection(Of Employment)
        Public Property Employments As SelectableCollection(Of Employment)
            Get
                Return _employments
            End Get
            Set(ByVal value As SelectableCollection(Of Employment))
                If Not Object.Equals(_employments, value) Then
                    _employments = value
                    OnPropertyChanged(NameOf(Employments))
                End If
            End Set
        End Property

        Private _selectedEmployment As Selectable(Of Employment)
        Public Property SelectedEmployment As Selectable(Of Employment)
            Get
                Return _selectedEmployment
            End Get
            Set(ByVal value As Selectable(Of Employment))
                If Not Object.Equals(_selectedEmployment, value) Then
                    _selectedEmployment = value
                    OnPropertyChanged(NameOf(SelectedEmployment))
                    ' IsEmploymentSelected is derived from this field, so both notifications are
                    ' raised together.
                    OnPropertyChanged(NameOf(IsEmploymentSelected))
                End If
            End Set
        End Property

        Public ReadOnly Property IsEmploymentSelected As Boolean
            Get
                Return _selectedEmployment IsNot Nothing
            End Get
        End Property

        Private _ExcludeEmploymentIds As IEnumerable(Of Guid)
        Public Property ExcludeEmploymentIds As IEnumerable(Of Guid)
            Get
                Return _ExcludeEmploymentIds
            End Get
            Set(value As IEnumerable(Of Guid))
                ' No load is started here. A new value takes effect the next time employments are
                ' fetched, because LoadEmploymentsAsync reads it at that moment.
                _ExcludeEmploymentIds = value
            End Set
        End Property

        Private Sub LoadSourceTyps()
            Dim enumNames = _services.GetEnumNamesService()
            ' When no enum name service is available, the lookup yields Nothing for each name
            ' instead of failing.
            _sourceTyps = New ItemObservableCollection(Of NameValuePair(Of EmploymentSourceTyp))(NameValuePair(Of EmploymentSourceTyp).CreateList(Function(s) enumNames?.GetName(s)), Me, NameOf(SourceTyps))
        End Sub

        Private _sourceTyps As New ItemObservableCollection(Of NameValuePair(Of EmploymentSourceTyp))(Me, NameOf(SourceTyps))

        Public ReadOnly Property SourceTyps As ItemObservableCollection(Of NameValuePair(Of EmploymentSourceTyp))
            Get
                Return _sourceTyps
            End Get
        End Property

        Private _selectedSourceTyp As EmploymentSourceTyp
        Private _businessSources As IEnumerable(Of NameValuePair(Of Guid))
        Private _departmentSources As IEnumerable(Of NameValuePair(Of Guid))
        Private _teamSources As IEnumerable(Of NameValuePair(Of Guid))
        Private _projectSources As IEnumerable(Of NameValuePair(Of Guid))
        Private _meetingSources As IEnumerable(Of NameValuePair(Of Guid))

        Public Property SelectedSourceTyp As EmploymentSourceTyp
            Get
                Return _selectedSourceTyp
            End Get
            Set(ByVal value As EmploymentSourceTyp)
                If _selectedSourceTyp <> value Then
                    _selectedSourceTyp = value
                    OnPropertyChanged(NameOf(SelectedSourceTyp))
                    ' Keeps the focused entry in SourceTyps in step with a value set from code.
                    ' FirstOrDefault yields Nothing if the type is not in the list.
                    _sourceTyps?.FocusItem(_sourceTyps.FirstOrDefault(Function(s) s.Value = value))
                    ' Assigning Sources cascades: its setter selects the first entry, and that
                    ' setter starts an employment load.
                    Sources = GetSourceFromTyp(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Maps a type to its cached list and wraps it in a fresh collection on each call. Types
        ''' without a case get an empty list. The caches are only filled by LoadSourcesAsync.
        ''' </summary>
        Private Function GetSourceFromTyp(typ As EmploymentSourceTyp) As ItemObservableCollection(Of NameValuePair(Of Guid))
            Dim source As IEnumerable(Of NameValuePair(Of Guid))
            Select Case typ
                Case EmploymentSourceTyp.Business
                    source = _businessSources
                    Exit Select
                Case EmploymentSourceTyp.Department
                    source = _departmentSources
                    Exit Select
                Case EmploymentSourceTyp.Team
                    source = _teamSources
                    Exit Select
                Case EmploymentSourceTyp.CustomerProject
                    source = _projectSources
                    Exit Select
                Case EmploymentSourceTyp.Meeting
                    source = _meetingSources
                    Exit Select
                Case Else
                    source = New NameValuePair(Of Guid)() {}
                    Exit Select
            End Select
            Return New ItemObservableCollection(Of NameValuePair(Of Guid))(source, Me, NameOf(Sources))
        End Function

        Private _sources As New ItemObservableCollection(Of NameValuePair(Of Guid))(Me, NameOf(Sources))
        Public Property Sources As ItemObservableCollection(Of NameValuePair(Of Guid))
            Get
                Return _sources
            End Get
            Set(ByVal value As ItemObservableCollection(Of NameValuePair(Of Guid)))
                If Not Object.Equals(_sources, value) Then
                    _sources = value
                    OnPropertyChanged(NameOf(Sources))
                    ' The first entry is selected automatically. An empty list makes
                    ' SelectedSource Nothing, and LoadEmploymentsAsync then returns without
                    ' touching Employments.
                    SelectedSource = _sources.FirstOrDefault()
                End If
            End Set
        End Property

        Private _selectedSource As NameValuePair(Of Guid)
        Public Property SelectedSource As NameValuePair(Of Guid)
            Get
                Return _selectedSource
            End Get
            Set(ByVal value As NameValuePair(Of Guid))
                If Not Object.Equals(_selectedSource, value) Then
                    _selectedSource = value
                    OnPropertyChanged(NameOf(SelectedSource))
                    OnPropertyChanged(NameOf(IsSourceSelected))
                    ' Moves the focus in the current Sources collection to the selection before
                    ' the employments for it are requested.
                    _sources?.FocusItem(value)
                    TryLoadEmployments()
                End If
            End Set
        End Property

        Public ReadOnly Property IsSourceSelected As Boolean
            Get
                Return _selectedSource IsNot Nothing
            End Get
        End Property

        Private Function GetEmployment() As Employment
            ' Nothing comes back when the environment provider is missing or reports no employment
            ' id. Every source builder below accepts a missing employment.
            Dim employmentId = _services.GetEnvironmentProvider()?.GetUserEmploymentId()
            If Not employmentId.HasValue Then
                Return Nothing
            End If

            Return _repository.Employments.GetEmployment(employmentId.Value)
        End Function

        Private Function GetBusinessSource(employment As Employment) As IEnumerable(Of NameValuePair(Of Guid))
            Dim ids As New List(Of Guid)
            ' With LoadForign on, ids come from the filter resolver, falling back to an empty set
            ' when the resolver is missing or returns Nothing. The list is then padded so the
            ' repository always receives at least one id.
            If _loadForign Then
                ids = If(_services.GetFilterResolver()?.GetBusinesses(), New Guid() {}).ToList
                If ids.Count = 0 Then
                    ids.Add(Guid.Empty)
                End If
            Else
                ' Otherwise only the user's default business is requested, or Guid.Empty when
                ' there is no employment.
                ids.Add(If(employment?.DefaultBusiness, Guid.Empty))
            End If
            ' OrderBy and Select are deferred, so the sort and pair creation run when the sequence
            ' is enumerated, not necessarily inside the background task. Each enumeration creates
            ' new pair objects.
            Return _repository.Businesses.GetBusinesses(ids, False, True).
                OrderBy(Function(s) s.SortId).
                Select(Function(business) New NameValuePair(Of Guid)(business.Name, business.BusinessUID) With {.Color = business.Color})
        End Function

        ''' <summary>
        ''' Chooses ids the same way as GetBusinessSource, using the filter resolver's departments
        ''' or the default department.
        ''' </summary>
        Private Function GetDepartmentSource(employment As Employment) As IEnumerable(Of NameValuePair(Of Guid))
            Dim ids As New List(Of Guid)
            If _loadForign Then
                ids = If(_services.GetFilterResolver()?.GetDepartments(), New Guid() {}).ToList
                If ids.Count = 0 Then
                    ids.Add(Guid.Empty)
                End If
            Else
                ids.Add(If(employment?.DefaultDepartment, Guid.Empty))
            End If
            Return _repository.Departments.GetDepartments(ids, False, True).
                OrderBy(Function(department) department.SortId).
                Select(Function(department) New NameValuePair(Of Guid)(department.Name, department.DepartmentUID) With {.Color = department.Color})
        End Function

        Private Function GetTeamSource(employment As Employment) As IEnumerable(Of NameValuePair(Of Guid))
            ' Teams, meetings and projects are all looked up by the employment, so without one the
            ' list is empty and no query is made.
            If employment Is Nothing Then
                Return New NameValuePair(Of Guid)() {}
            End If

            Return _repository.Teams.GetEmploymentTeams(employment.EmploymentUID).
                OrderBy(Function(team) team.SortId).
                Select(Function(team) New NameValuePair(Of Guid)(team.Name, team.TeamUID) With {.Color = team.Color})
        End Function

        Private Function GetMeetingSource(employment As Employment) As IEnumerable(Of NameValuePair(Of Guid))
            If employment Is Nothing Then
                Return New NameValuePair(Of Guid)() {}
            End If

            ' Meetings are ordered by start time instead of a sort id, and each pair takes its
            ' color from the meeting category.
            Return _repository.Meetings.GetEmploymentMeetings(employment.EmploymentUID).
                OrderBy(Function(meeting) meeting.StartTime).
                Select(Function(meeting) New NameValuePair(Of Guid)(meeting.Name, meeting.Id) With {.Color = meeting.CategoryColor})
        End Function

        Private Function GetCustomerProjectSource(employment As Employment) As IEnumerable(Of NameValuePair(Of Guid))
            If employment Is Nothing Then
                Return New NameValuePair(Of Guid)() {}
            End If

            Return _repository.CustomerProjects.GetEmploymentProjects(employment.EmploymentUID).
                OrderBy(Function(project) project.SortId).
                Select(Function(project) New NameValuePair(Of Guid)(project.Name, project.ProjectUID) With {.Color = project.Color})
        End Function

        ''' <summary>
        ''' Fire-and-forget reload used by the LoadForign setter. Exceptions go to the exception
        ''' handler because an Async Sub cannot pass them to a caller.
        ''' </summary>
        Private Async Sub TryLoadSources()
            Try
                BusyOperations += 1
                ' Captured as a Guid before the reload, because the rebuilt list holds new pair
                ' objects and the old selection can only be found again by its value.
                Dim selectedSourceId = _selectedSource?.Value
                Await LoadSourcesAsync()
                'Important to update soureces for the current typ again. Because a type may be already selected.
                Sources = GetSourceFromTyp(_selectedSourceTyp)
                ' Example: if the selected department's id is still among the reloaded
                ' departments, it is selected again. Otherwise the first entry chosen by the
                ' Sources setter stays.
                If selectedSourceId.HasValue Then
                    Dim oldSelectedSoruce = Sources.FirstOrDefault(Function(x) x.Value = selectedSourceId.Value)
                    If oldSelectedSoruce IsNot Nothing Then
                        SelectedSource = oldSelectedSoruce
                    End If
                End If
            Catch ex As Exception
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingMetadata, ex, NameOf(TryLoadSources))
            Finally
                ' Placed in Finally so the busy counter drops back even when loading fails.
                BusyOperations -= 1
            End Try
        End Sub

        ''' <summary>
        ''' Fills the caches and applies a preset type and source id. Setting the type and then the
        ''' source can request two employment loads in a row, and TryLoadEmployments folds the
        ''' second into a follow-up run.
        ''' </summary>
        Public Async Function LoadSourcesAsync(presetSourceTyp As EmploymentSourceTyp, presetSourceId As Guid?) As Task
            Try
                BusyOperations += 1
                'We need eigther reload the sources (via sourcetyp change) or set manually to the pre-configured one
                Await LoadSourcesAsync()
                ' The setter ignores an unchanged value, so when the type already matches, Sources
                ' must be rebuilt explicitly from the newly loaded cache.
                If _selectedSourceTyp <> presetSourceTyp Then
                    SelectedSourceTyp = presetSourceTyp
                Else
                    Sources = GetSourceFromTyp(presetSourceTyp)
                End If

                'Source may not be loaded initially. Then we set preset source id manually.
                If presetSourceId.HasValue Then
                    ' If the preset id is not in the list, the first entry selected by the Sources
                    ' setter remains.
                    Dim oldSelectedSoruce = Sources.FirstOrDefault(Function(x) x.Value = presetSourceId.Value)
                    If oldSelectedSoruce IsNot Nothing Then
                        SelectedSource = oldSelectedSoruce
                    End If
                End If
            Catch ex As Exception
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingMetadata, ex, NameOf(LoadSourcesAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Private Async Function LoadSourcesAsync() As Task
            ' The employment is looked up once and shared by all five builders, which run together
            ' on a thread-pool thread.
            Dim loadedSources = Await Task.Run(Function()
                                                   Dim employment = GetEmployment()
                                                   Return (GetBusinessSource(employment), GetDepartmentSource(employment), GetCustomerProjectSource(employment), GetMeetingSource(employment), GetTeamSource(employment))
                                               End Function)
            ' The tuple order is business, department, project, meeting, team, which differs from
            ' the field declaration order. These Item indices must match the tuple built above.
            _businessSources = loadedSources.Item1
            _departmentSources = loadedSources.Item2
            _projectSources = loadedSources.Item3
            _meetingSources = loadedSources.Item4
            _teamSources = loadedSources.Item5
        End Function

        Private _isLoadingEmployments As Boolean
        ''' <summary>
        ''' Re-entrancy guard for TryLoadEmployments: while a load is running, further requests only
        ''' increase this counter.
        ''' </summary>
        Private _employmentReloadsRequested As Integer
        Private Async Sub TryLoadEmployments()
            If _isLoadingEmployments Then
                _employmentReloadsRequested += 1
                Return
            End If
            Try
                BusyOperations += 1
                ' Reset at the start, so any number of requests made during this load collapse
                ' into one follow-up run. Example: three selection changes during a load leave the
                ' counter at 3, and exactly one more load follows, reading the latest selection.
                _employmentReloadsRequested = 0
                _isLoadingEmployments = True
                Await LoadEmploymentsAsync()
            Catch ex As Exception
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingEmployees, ex, NameOf(TryLoadEmployments))
            Finally
                BusyOperations -= 1
                ' Cleared before the follow-up call, so that call actually loads instead of being
                ' counted as another pending request.
                _isLoadingEmployments = False
                If _employmentReloadsRequested > 0 Then
                    TryLoadEmployments()
                End If
            End Try
        End Sub

        Private Async Function LoadEmploymentsAsync() As Task
            If Not IsSourceSelected Then
                Return
            End If
            ' Selection and exclusions are copied before the background query starts, so changes
            ' made while it runs only affect the next load.
            Dim sourceTyp = _selectedSourceTyp
            Dim sourceId = _selectedSource
            Dim excludeIds = _ExcludeEmploymentIds
            ' The query runs off the calling thread, and its results are ordered by business sort
            ' id, then by department sort id.
            Dim result = Await Task.Factory.StartNew(Function() _repository.Employments.GetEmployments(sourceTyp, sourceId.Value, excludeIds).OrderBy(Function(s) s.BusinessSortId).ThenBy(Function(s) s.DepartmentSortId))
            ' The typed Nothing selects the constructor overload that takes a Func(Of Employment,
            ' Boolean). The whole collection is replaced rather than updated in place.
            Employments = New SelectableCollection(Of Employment)(result, CType(Nothing, Func(Of Employment, Boolean)))
        End Function

    End Class

End Namespace
