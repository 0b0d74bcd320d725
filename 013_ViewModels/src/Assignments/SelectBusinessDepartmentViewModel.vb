' Drives a two-level picker where the choice of business narrows the departments offered.
' LoadDataAsync fetches both lists on a worker thread, keeps every department in _allDepartments,
' then assigns Businesses, whose setter selects the first business. That selection rebuilds
' Departments from _allDepartments, which in turn selects the first department. CanSaveAssignment
' turns true once both selections are set, and each change raises property-changed notifications
' for bound views.
Imports Models.Assignment
Imports ViewModels.Services
Namespace Assignments
Partial Public Class SelectBusinessDepartmentViewModel
    Inherits ViewModelBase

    Private _businessesRepository As IBusinessesRepository
    Private _departmensRepository As IDepartmentsRepository
    Private _services As IServicesFactory

    Private _businesses As IList(Of Business) = New Business() {}
    Private _selectedBusiness As Business
    ''' <summary>
    ''' Stays Nothing until LoadDataAsync finishes, so SetBusinessDepartments yields an empty
    ''' department list before that.
    ''' </summary>
    Private _allDepartments As IList(Of Department)
    Private _departments As IList(Of Department) = New Department() {}
    Private _selectedDepartment As Department

    Public Sub New(businessesRepository As IBusinessesRepository, departmentsRepository As IDepartmentsRepository, services As IServicesFactory)
        If (businessesRepository Is Nothing) Then
            Throw New ArgumentNullException("businessesRepository")
        End If
        If (departmentsRepository Is Nothing) Then
            Throw New ArgumentNullException("departmentsRepository")
        End If
        If (services Is Nothing) Then
            Throw New ArgumentNullException("services")
        End If
        _businessesRepository = businessesRepository
        _departmensRepository = departmentsRepository
        _services = services

    End Sub

    Public ReadOnly Property CanSaveAssignment As Boolean
        Get
            Return _selectedBusiness IsNot Nothing AndAlso _selectedDepartment IsNot Nothing
        End Get
    End Property

    Public Property Businesses As IList(Of Business)
        Get
            Return _businesses
        End Get
        Set(value As IList(Of Business))
            ' Unless Object.Equals reports the lists equal, Nothing is replaced by an empty array
            ' so the getter never returns Nothing.
            If Not Object.Equals(_businesses, value) Then
                Dim now = _selectedBusiness
                value = If(value, New Business() {})
                _businesses = value
                OnPropertyChanged("Businesses")
                ' The selection is replaced only if nothing changed it while the notification ran;
                ' the first item, or Nothing for an empty list, becomes selected and cascades into
                ' Departments.
                If Object.Equals(_selectedBusiness, now) Then
                    Me.SelectedBusiness = value.FirstOrDefault()
                End If
            End If
        End Set
    End Property

    Public Property SelectedBusiness As Business
        Get
            Return _selectedBusiness
        End Get
        Set(value As Business)
            If Not Object.Equals(_selectedBusiness, value) Then
                _selectedBusiness = value
                OnPropertyChanged("SelectedBusiness")
                OnPropertyChanged("CanSaveAssignment")
                ' Each business change rebuilds the department list, which can also reset
                ' SelectedDepartment.
                SetBusinessDepartments()
            End If
        End Set
    End Property

    Public Property Departments As IList(Of Department)
        Get
            Return _departments
        End Get
        Set(value As IList(Of Department))
            If Not Object.Equals(_departments, value) Then
                Dim now = _selectedDepartment
                value = If(value, New Department() {})
                _departments = value
                OnPropertyChanged("Departments")
                ' Same rule as Businesses: untouched selections move to the first department, or
                ' to Nothing when the list is empty.
                If Object.Equals(_selectedDepartment, now) Then
                    Me.SelectedDepartment = value.FirstOrDefault()
                End If
            End If
        End Set
    End Property

    Public Property SelectedDepartment As Department
        Get
            Return _selectedDepartment
        End Get
        Set(value As Department)
            If Not Object.Equals(_selectedDepartment, value) Then
                _selectedDepartment = value
                OnPropertyChanged("SelectedDepartment")
                OnPropertyChanged("CanSaveAssignment")
            End If
        End Set
    End Property

    Private Sub SetBusinessDepartments()
        If (_selectedBusiness Is Nothing OrElse _allDepartments Is Nothing OrElse _allDepartments.Count = 0) Then
            Departments = New Department() {}
        Else
            ' Departments listing Guid.Empty show under every business. Example: with departments
            ' D1{B1}, D2{Empty} and selected B2, only D2 is kept. The all-businesses entry, whose
            ' id is Guid.Empty, also keeps only D2.
            Departments = (From dep In _allDepartments Where dep.Businesses.Contains(Guid.Empty) OrElse dep.Businesses.Contains(_selectedBusiness.BusinessUID)).ToList()

        End If
    End Sub

    ''' <summary>
    ''' The business goes first because selecting it rebuilds _departments, and the department id is
    ''' then looked up in that new list. Ids that are not found leave the current selection
    ''' unchanged.
    ''' </summary>
    Public Sub SetSelection(businessId As Guid, departmentId As Guid)
        Dim selectedBusiness = _businesses.FirstOrDefault(Function(x) x.BusinessUID = businessId)
        If (selectedBusiness IsNot Nothing) Then Me.SelectedBusiness = selectedBusiness
        Dim selectedDepartment = _departments.FirstOrDefault(Function(x) x.DepartmentUID = departmentId)
        If (selectedDepartment IsNot Nothing) Then Me.SelectedDepartment = selectedDepartment
    End Sub

    Private Function GetData(emptyGuidBusinessOk As Boolean, emptyGuidDepartmentOk As Boolean) As Tuple(Of IList(Of Business), IList(Of Department))
        Return New Tuple(Of IList(Of Business), IList(Of Department))(GetBusinesses(emptyGuidBusinessOk), GetDepartments(emptyGuidDepartmentOk))
    End Function

    Private Function GetBusinesses(emptyGuidBusinessOk As Boolean) As IList(Of Business)
        Dim list = New List(Of Business)()
        If emptyGuidBusinessOk Then
            ' An optional leading entry with Guid.Empty stands for all businesses; as the first
            ' item, it becomes the default selection after loading.
            list.Add(New Business() With {
            .BusinessUID = Guid.Empty,
            .Name = _services.GetLocalizationService()?.AllBusinesses
        })
        End If
        ' A missing resolver gives an empty id set to the repository. Results are sorted by
        ' SortId, then Name, and placed after any placeholder.
        Dim businesses As IEnumerable(Of Guid) = If(_services.GetFilterResolver()?.GetBusinesses(), New Guid() {})
        list.AddRange((From bus In _businessesRepository.GetBusinesses(businesses, False, False) Order By bus.SortId, bus.Name))
        Return list
    End Function

    Private Function GetDepartments(emptyDepartmentOk As Boolean) As IList(Of Department)
        Dim list = New List(Of Department)()
        If (emptyDepartmentOk) Then
            ' The placeholder lists Guid.Empty as its business, so the filter in
            ' SetBusinessDepartments keeps it under every business.
            list.Add(New Department() With {
            .Businesses = New Guid() {Guid.Empty},
            .DepartmentUID = Guid.Empty,
            .Name = _services.GetLocalizationService()?.AllDepartments
        })
        End If
        Dim departments As IEnumerable(Of Guid) = If(_services.GetFilterResolver()?.GetDepartments(), New Guid() {})
        list.AddRange((From dep In _departmensRepository.GetDepartments(departments, False, False) Order By dep.SortId, dep.Name))
        Return list
    End Function

    Public Async Function LoadDataAsync(emptyGuidBusinessOk As Boolean, emptyGuidDepartmentOk As Boolean) As Task
        Try
            BusyOperations += 1
            ' GetData runs on a thread-pool thread, and the results are assigned only after the
            ' await completes.
            Dim result = Await Task.Run(Function() GetData(emptyGuidBusinessOk, emptyGuidDepartmentOk))
            ' Must precede the Businesses assignment: that setter selects a business and filters
            ' _allDepartments immediately, so swapping the two lines would leave Departments
            ' empty.
            _allDepartments = result.Item2
            Businesses = result.Item1
        Catch ex As Exception
            ' Failures are reported through the exception handler, if one exists, and are not
            ' rethrown. The lists keep their previous contents, and the Finally block still lowers
            ' BusyOperations.
            _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData, ex, NameOf(LoadDataAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
