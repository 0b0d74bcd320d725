' Backs a company board screen: it loads team, business and department filter lists, queries an
' ordered employment list through the repository for the active filters, and forwards the chosen
' employment to a detail view model and a feeds view model. InitializeAsync loads the filters,
' then the employments, then the feed metadata. After that, toggling a filter flag or a selection
' inside a filter collection starts a reload. Each reload takes a version number, and only the
' newest one replaces Employments. Replacing Employments selects its first item, which raises
' SelectedEmploymentChanged and starts loading that employment's feed conversation.
Imports System.Collections.ObjectModel
Imports ViewModels.Feeds
Imports Models
Imports Models.Assignment
Imports Models.Organization
Imports Models.Solrotro.Companyboard
Imports Models.Solrotro
Imports System.Threading.Tasks
Imports Business = Models.Assignment.Business
Imports Department = Models.Assignment.Department

Namespace Solrotro.Companyboard
	Public Class CompanyboardViewModel
		Inherits AutoSaveViewModelBase

		Private _CompanyboardDetailViewModel As CompanyboardDetailViewModel
		Public ReadOnly Property CompanyboardDetailViewModel As CompanyboardDetailViewModel
			Get
				Return _CompanyboardDetailViewModel
			End Get
		End Property

		Private _FeedsViewModel As FeedsViewModel
		Public ReadOnly Property FeedsViewModel As FeedsViewModel
			Get
				Return _FeedsViewModel
			End Get
		End Property

		''' <summary>
		''' Only repository and viewmodelsFactory are checked. Without services the user employment
		''' id can't be found, so filter and employment loading throw inside their Try blocks and
		''' end in the Catch.
		''' </summary>
		Public Sub New(repository As ISolrotroUnitOfWork, viewmodelsFactory As ISolrotroViewModelsFactory, Optional services As ViewModels.Services.IServicesFactory = Nothing, Optional commands As ISolrotroCommandFactory = Nothing)
			If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
			If viewmodelsFactory Is Nothing Then Throw New ArgumentNullException(NameOf(viewmodelsFactory))
			_repository = repository
			_services = services
			_commands = commands

			_CompanyboardDetailViewModel = viewmodelsFactory.GetCompanyboardDetailViewModel()
			_FeedsViewModel = viewmodelsFactory.GetFeedsViewModel()
			' The detail view model receives each selection change from here, including the extra
			' notification raised after every applied employment load.
			AddHandler Me.SelectedEmploymentChanged, AddressOf CompanyboardDetailViewModel.HandleSelectedEmploymentChanged
		End Sub

		Private _repository As ISolrotroUnitOfWork
		Private _services As ViewModels.Services.IServicesFactory
		Private _commands As ISolrotroCommandFactory

		''' <summary>
		''' Raised, when the list grouping mode changed
		''' </summary>
		Public Event ListGroupingModeChanged(sender As Object, mode As CompanyboardListGroupingMode)
		Private Sub OnListGroupingModeChanged()
			RaiseEvent ListGroupingModeChanged(Me, _listGroupingMode)
		End Sub
		Private _listGroupingMode As CompanyboardListGroupingMode = CompanyboardListGroupingMode.Department
		Public Property ListGroupingMode As CompanyboardListGroupingMode
			Get
				Return _listGroupingMode
			End Get
			Set(value As CompanyboardListGroupingMode)
				' The event is raised before PropertyChanged, so its listeners read the new mode.
				' No reload follows; the three grouping functions read _listGroupingMode when
				' called, so callers must regroup themselves.
				If _listGroupingMode <> value Then
					_listGroupingMode = value
					OnListGroupingModeChanged()
					OnPropertyChanged()
				End If
			End Set
		End Property

		''' <summary>
		''' Gets the group value in the list employment which can be used to group a ListEmployment list by grouping mode
		''' </summary>
		Public Function GetGroupValueFromListEmployment(employment As ListEmployment) As Object
			If employment Is Nothing Then Return Nothing

			' With Department mode, an employment in department D returns D's id, so all rows of D
			' share one group key; any other mode returns Nothing and puts every row in one group.
			Select Case _listGroupingMode
				Case CompanyboardListGroupingMode.Department
					Return employment.DepartmentId
				Case CompanyboardListGroupingMode.Business
					Return employment.BusinessId
				Case Else
					Return Nothing
			End Select
		End Function
		''' <summary>
		''' Gets the group value in the list employment which can be used for sort
		''' </summary>
		Public Function GetGroupSortFromListEmployment(employment As ListEmployment) As Object
			If employment Is Nothing Then Return Nothing

			Select Case _listGroupingMode
				Case CompanyboardListGroupingMode.Department
					Return employment.DepartmentSortId
				Case CompanyboardListGroupingMode.Business
					Return employment.BusinessSortId
				Case Else
					Return Nothing
			End Select
		End Function
		''' <summary>
		''' Gets the group name in the list employment which can be used to display the group based on the grouping mode
		''' </summary>
		Public Function GetGroupNameFromListEmployment(employment As ListEmployment) As String
			' Returns an empty string for a null employment, where the two functions above return
			' Nothing.
			If employment Is Nothing Then Return String.Empty

			Select Case _listGroupingMode
				Case CompanyboardListGroupingMode.Department
					Return employment.DepartmentName
				Case CompanyboardListGroupingMode.Business
					Return employment.BusinessName
				Case Else
					Return String.Empty
			End Select
		End Function

		''' <summary>
		''' Changing the mode neither reloads nor updates the three flags; it takes effect the next
		''' time DisableFiltersIfNoneSelected runs.
		''' </summary>
		Private _filterMode As CompanyboardFilterMode = CompanyboardFilterMode.Teams
		Public Property FilterMode As CompanyboardFilterMode
			Get
				Return _filterMode
			End Get
			Set(value As CompanyboardFilterMode)
				If _filterMode <> value Then
					_filterMode = value
					OnPropertyChanged()
				End If
			End Set
		End Property

		''' <summary>
		''' Each flag setter starts a reload only when the value actually changes.
		''' </summary>
		Private _filterTeams As Boolean = True
		Public Property FilterTeams As Boolean
			Get
				Return _filterTeams
			End Get
			Set(value As Boolean)
				If _filterTeams <> value Then
					_filterTeams = value
					OnPropertyChanged()
					TryReloadEmployments()
				End If
			End Set
		End Property
		''' <summary>
		''' LoadFilters replaces these collections, so bindings see the new lists only through the
		''' PropertyChanged it raises afterwards.
		''' </summary>
		Private _teams As New SelectableCollection(Of Team)()
		Public ReadOnly Property Teams As SelectableCollection(Of Team)
			Get
				Return _teams
			End Get
		End Property

		Private _filterBusinesses As Boolean = False
		Public Property FilterBusinesses As Boolean
			Get
				Return _filterBusinesses
			End Get
			Set(value As Boolean)
				If _filterBusinesses <> value Then
					_filterBusinesses = value
					OnPropertyChanged()
					TryReloadEmployments()
				End If
			End Set
		End Property
		Private _business As New SelectableCollection(Of Business)()
		Public ReadOnly Property Businesses As SelectableCollection(Of Business)
			Get
				Return _business
			End Get
		End Property

		Private _filterDepartments As Boolean = False
		Public Property FilterDepartments As Boolean
			Get
				Return _filterDepartments
			End Get
			Set(value As Boolean)
				If _filterDepartments <> value Then
					_filterDepartments = value
					OnPropertyChanged()
					TryReloadEmployments()
				End If
			End Set
		End Property
		Private _departments As New SelectableCollection(Of Department)()
		Public ReadOnly Property Departments As SelectableCollection(Of Department)
			Get
				Return _departments
			End Get
		End Property

		Private _employments As New ObservableCollection(Of ListEmployment)()
		Public Property Employments As ObservableCollection(Of ListEmployment)
			Get
				Return _employments
			End Get
			Set(value As ObservableCollection(Of ListEmployment))
				' LoadEmployments always passes a new collection instance, so each applied load
				' passes this check.
				If Not Object.Equals(_employments, value) Then
					_employments = value
					OnPropertyChanged()
					' An empty or Nothing list leaves the selection as Nothing.
					SelectedEmployment = If(value?.FirstOrDefault(), Nothing)
				End If
			End Set
		End Property

		''' <summary>
		''' Raises when the selected list employment is changed
		''' </summary>
		Public Event SelectedEmploymentChanged(sender As Object, employment As ListEmployment)
		Private Sub OnSelectedEmploymentChanged()
			RaiseEvent SelectedEmploymentChanged(Me, _selectedEmployment)
		End Sub
		Private _selectedEmployment As ListEmployment
		Public Property SelectedEmployment As ListEmployment
			Get
				Return _selectedEmployment
			End Get
			Set(value As ListEmployment)
				' The comparison uses ListEmployment's Equals. A reloaded item equal to the old
				' selection changes nothing here, which is why LoadEmployments raises the event
				' itself.
				If Not Object.Equals(_selectedEmployment, value) Then
					_selectedEmployment = value
					OnPropertyChanged()
					OnSelectedEmploymentChanged()
					' Not awaited; the feed load runs while the setter returns.
					TryLoadEmploymentData()
				End If
			End Set
		End Property

		Private Function GetTeams() As SelectableCollection(Of Team)
			Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
			' Runs on a worker thread inside LoadFilters, whose Catch handles this exception.
			If employmentId Is Nothing Then Throw New ArgumentNullException(NameOf(employmentId))
			' Only the current user's teams are offered, while businesses and departments come
			' from the full lists.
			Dim result = _repository.Teams.GetEmploymentTeams(employmentId.Value)
			Return New SelectableCollection(Of Team)(result, CType(Nothing, Func(Of Team, Boolean)))
		End Function

		Private Function GetBusinesses() As SelectableCollection(Of Business)
			Return New SelectableCollection(Of Business)(_repository.Businesses.GetAllBusinesses(False), Function(s) False)
		End Function

		Private Function GetDepartments() As SelectableCollection(Of Department)
			Return New SelectableCollection(Of Department)(_repository.Departments.GetAllDepartments(False), Function(s) False)
		End Function

		Private _loadingEmployments As Boolean
		''' <summary>
		''' Incremented by each load; a finished load applies its result only if its number is still
		''' the latest.
		''' </summary>
		Private _employmentsLoadVersion As Integer
		''' <summary>
		''' Counts loads still running, so LoadingEmployments stays True until the last one ends.
		''' </summary>
		Private _pendingEmploymentLoads As Integer
		Public Property LoadingEmployments As Boolean
			Get
				Return _loadingEmployments
			End Get
			Set(value As Boolean)
				If _loadingEmployments <> value Then
					_loadingEmployments = value
					OnPropertyChanged()
				End If
			End Set
		End Property

		''' <summary>
		'''Gets an ordered enumerable based on the grouping and sorting of the ListEmployment
		''' </summary>
		Private Function GetOrderedEmploymentList(employments As IEnumerable(Of ListEmployment)) As IEnumerable(Of ListEmployment)
			' Rows are ordered by group sort id first, then group name, prefix, sort id and name.
			' Each later key only breaks ties left by the earlier ones.
			Return employments.OrderBy(Function(s) s.SortGroupSortId).ThenBy(Function(s) s.SortGroupName).ThenBy(Function(s) s.SortPrefix).ThenBy(Function(s) s.SortId).ThenBy(Function(s) s.Name)
		End Function

		Private Function GetCompanyboardFilter() As CompanyBoardFilter
			Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
			If employmentId Is Nothing Then Throw New ArgumentNullException(NameOf(employmentId))

			' Visibility falls back to the enum's default when no environment provider is
			' available.
			Dim result As New CompanyBoardFilter With {
				.EmploymentId = employmentId.Value,
				.Visibility = (_services?.GetEnvironmentProvider()?.GetVisibilityLevel()).GetValueOrDefault()
			}

			' A disabled dimension sends Nothing. Each Select is lazy, so the selected ids are
			' read when the repository enumerates them on the worker thread.
			If _filterBusinesses Then
				result.Businesses = _business?.GetSelectedItems()?.Select(Function(s) s.BusinessUID)
			Else
				result.Businesses = Nothing
			End If

			If _filterDepartments Then
				result.Departments = _departments?.GetSelectedItems()?.Select(Function(s) s.DepartmentUID)
			Else
				result.Departments = Nothing
			End If

			If _filterTeams Then
				result.Teams = _teams?.GetSelectedItems()?.Select(Function(s) s.TeamUID)
			Else
				result.Teams = Nothing
			End If

			Return result
		End Function

		''' <summary>
		''' The order matters: employments need the filter collections in place before they query,
		''' and the Finally ends the loading notice even if a step throws.
		''' </summary>
		Public Async Function InitializeAsync() As Task
			Try
				_services?.GetLoadingNotificationService()?.StartLoading(Me, Nothing)

				Await LoadFilters()
				Await LoadEmployments()
				Await FeedsViewModel.LoadMetadataAsync()

			Finally
				_services?.GetLoadingNotificationService()?.EndLoading(Me)
			End Try
		End Function

		Private Async Sub TryLoadEmploymentData()
			If _selectedEmployment Is Nothing Then Return
			' Guid.Empty stands in for the user's id when the environment provider yields none.
			Await FeedsViewModel.LoadFeedConversationAsync(If(_services?.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty), _selectedEmployment.EmploymentId)
		End Sub

		Private Async Function LoadFilters() As Task
			Try
				BusyOperations += 1
				' All three lists are queried together on a background task, and the fields are
				' swapped only after all three succeed.
				Dim result = Await Task.Factory.StartNew(Function()
															 Return Tuple.Create(Of SelectableCollection(Of Team), SelectableCollection(Of Business), SelectableCollection(Of Department))(GetTeams(), GetBusinesses(), GetDepartments())
														 End Function)

				' Handlers come off the old collections first, so their selection changes no
				' longer trigger reloads once they are replaced.
				RemoveHandler _teams.IsSelectedChanged, AddressOf HandleFilterSelectedChanged
				RemoveHandler _business.IsSelectedChanged, AddressOf HandleFilterSelectedChanged
				RemoveHandler _departments.IsSelectedChanged, AddressOf HandleFilterSelectedChanged

				_teams = result.Item1
				_business = result.Item2
				_departments = result.Item3

				AddHandler _teams.IsSelectedChanged, AddressOf HandleFilterSelectedChanged
				AddHandler _business.IsSelectedChanged, AddressOf HandleFilterSelectedChanged
				AddHandler _departments.IsSelectedChanged, AddressOf HandleFilterSelectedChanged

				' With the default Teams mode, only FilterTeams can end up True, and only if some
				' team is selected.
				DisableFiltersIfNoneSelected()

				OnPropertyChanged(NameOf(Teams))
				OnPropertyChanged(NameOf(Businesses))
				OnPropertyChanged(NameOf(Departments))

			Catch ex As Exception
				_services?.GetExceptionHandler().HandleException(_services?.GetLocalizationService()?.ErrorLoadingFilters, ex, NameOf(LoadFilters))
			Finally
				BusyOperations -= 1
			End Try
		End Function

		Private Sub HandleFilterSelectedChanged(item As Object)
			DisableFiltersIfNoneSelected()
			TryReloadEmployments()
		End Sub

		Private Sub DisableFiltersIfNoneSelected()
			' Example: in Business mode with 3 teams and 2 businesses selected, FilterTeams
			' becomes False and FilterBusinesses True. Each flag that changes starts its own
			' reload, and the version counter keeps only the last.
			FilterTeams = _teams.GetSelectedItems().Count > 0 AndAlso _filterMode = CompanyboardFilterMode.Teams
			FilterBusinesses = _business.GetSelectedItems().Count > 0 AndAlso _filterMode = CompanyboardFilterMode.Business
			FilterDepartments = _departments.GetSelectedItems().Count > 0 AndAlso _filterMode = CompanyboardFilterMode.Department
		End Sub

		''' <summary>
		''' Async Sub lets property setters and event handlers start a load without awaiting it.
		''' </summary>
		Private Async Sub TryReloadEmployments()
			Await LoadEmployments()
		End Sub

		Private Async Function LoadEmployments() As Task
			Try
				' Both flags are reset in Finally once no query is running, so a failed query does
				' not leave the view marked as loading.
				_pendingEmploymentLoads += 1
				' Example: load A takes version 1 and load B version 2. When A returns, 1 differs
				' from 2, so A's result is dropped; the pending count falls from 2 to 1, and
				' LoadingEmployments stays True until B finishes.
				_employmentsLoadVersion += 1
				Dim version = _employmentsLoadVersion
				LoadingEmployments = True
				BusyOperations += 1

				Dim result = Await Task.Factory.StartNew(Function()
															 Return _repository.Companyboard.GetEmploymentsList(GetCompanyboardFilter())
														 End Function)

				' Returning here still runs Finally, so the counters stay balanced.
				If version <> _employmentsLoadVersion Then Return

				Employments = New ObservableCollection(Of ListEmployment)(GetOrderedEmploymentList(result))
				' Raised again so the detail view model hears of every applied load even when the
				' setter skipped its event; when the selection did change, handlers receive it
				' twice.
				OnSelectedEmploymentChanged()

			Catch ex As Exception
				_services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingEmployment, ex, NameOf(LoadEmployments))
			Finally
				_pendingEmploymentLoads -= 1
				LoadingEmployments = _pendingEmploymentLoads > 0
				BusyOperations -= 1
			End Try
		End Function

	End Class
End Namespace
