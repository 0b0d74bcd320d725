' Presents employments for a fixed set of businesses and departments, loaded from the employees
' unit of work, and tracks which one is selected. LoadEmployeesAsync runs GetEmployments as a
' separate task and assigns the sorted result to Employments. That setter notifies listeners and
' moves the selection to the first entry. IsBusy stays True while a load runs.
Imports System.Collections.ObjectModel
Imports Models.Employees
Imports ViewModels.Employees.Queries
Imports ViewModels.Services
Imports Models.Repositories

Namespace Employees
    Partial Public Class EmployeeListViewModel
        Inherits ViewModelBase

        Private _repository As IEmployeesUnitOfWork
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService

        Private _filterBusinesses As IEnumerable(Of Guid)
        Private _filterDepartments As IEnumerable(Of Guid)

        Public Sub New(repository As IEmployeesUnitOfWork,
                       businesses As IEnumerable(Of Guid),
                       departments As IEnumerable(Of Guid),
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing)
            ' Only the repository is required. The filters and both services may be Nothing, and
            ' the services are used only through null-conditional calls.
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

            _repository = repository
            _filterBusinesses = businesses
            _filterDepartments = departments

            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
        End Sub

        Private _employments As ReadOnlyCollection(Of Employment)

        Public Property Employments As ReadOnlyCollection(Of Employment)
            Get
                Return _employments
            End Get
            Set(value As ReadOnlyCollection(Of Employment))
                ' Assigning an equal collection returns here, so neither the notification nor the
                ' selection reset below happens.
                If Equals(_employments, value) Then Exit Property
                _employments = value
                OnPropertyChanged("Employments")

                ' Each new list selects its first entry. An empty list or Nothing clears the
                ' selection.
                Me.SelectedEmployment = value?.FirstOrDefault()
            End Set
        End Property

        Private _selectedEmployment As Employment

        Public Property SelectedEmployment As Employment
            Get
                Return _selectedEmployment
            End Get
            Set(value As Employment)
                If Equals(_selectedEmployment, value) Then Exit Property
                _selectedEmployment = value
                OnPropertyChanged("SelectedEmployment")
            End Set
        End Property

        Private Function GetEmployments() As ReadOnlyCollection(Of Employment)
            ' Only employments with status NichtSpezifiziert or Aktiv are requested, and the
            ' per-diem restriction is switched off.
            Dim beschäftigungsstatus = {HumanResourcesEnums.Beschäftigungsstatus.NichtSpezifiziert, HumanResourcesEnums.Beschäftigungsstatus.Aktiv}
            Dim eligibleForPerDiemAtDifferentWorkplacesOnly = False
            Dim query = New EmployeeListQuery(_filterBusinesses, _filterDepartments, beschäftigungsstatus, eligibleForPerDiemAtDifferentWorkplacesOnly)
            ' Sorts by business, then department, workplace, activity and employee. Each level
            ' orders by sort id first and then by name, so entries with equal sort ids fall into
            ' alphabetical order.
            Dim employments = _repository.Employments.GetEmployments(query).OrderBy(Function(x) x.BusinessSortId).ThenBy(Function(x) x.BusinessName).ThenBy(Function(x) x.DepartmentSortId).ThenBy(Function(x) x.DepartmentName).ThenBy(Function(x) x.WorkplaceSortId).ThenBy(Function(x) x.WorkplaceShortname).ThenBy(Function(x) x.ActivitySortId).ThenBy(Function(x) x.ActivityShortname).ThenBy(Function(x) x.EmployeeId).ThenBy(Function(x) x.EmployeeName).ToList()
            Return New ReadOnlyCollection(Of Employment)(employments)
        End Function

        Public Async Function LoadEmployeesAsync() As Task
            Try

                IsBusy = True
                ' The query runs in a task started by Task.Factory.StartNew, and Employments is
                ' set only after that task completes.
                Me.Employments = Await Task.Factory.StartNew(AddressOf GetEmployments)
            Catch ex As Exception
                ' With no handler the exception is swallowed, and Employments keeps its previous
                ' value.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingEmployees, ex, NameOf(LoadEmployeesAsync))
            Finally
                IsBusy = False
            End Try
        End Function

    End Class
End Namespace
