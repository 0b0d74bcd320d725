' Backs a four-level picker of business, department, workplace and activity. The load methods
' fetch all four lists on a worker task through the repositories and keep the department,
' workplace and activity lists as unfiltered master copies. They then assign Businesses, which
' starts a cascade: each selection change re-filters the lists below it from those master copies,
' and each list change selects its first entry. Optional placeholder entries with Guid.Empty
' identifiers stand for "all" and, when selected, switch off filtering at their level.
' SetSelection restores a saved choice and only finds entries once loading has filled the lists.
Imports Models.Assignment
Imports Models.Organization
Imports Business = Models.Assignment.Business
Imports Department = Models.Assignment.Department
Imports Workplace = Models.Assignment.Workplace
Imports Activity = Models.Assignment.Activity

Namespace Assignments

    Partial Public Class SelectFullAssignmentViewModel
        Inherits ViewModelBase

#Region "Private data"

        Dim _activitiesRepository As IActivitiesRepository
        Dim _businessesRepository As IBusinessesRepository
        Dim _departmensRepository As IDepartmentsRepository
        Dim _workplacesRepository As IWorkplacesRepository

        ''' <summary>
        ''' Supplies the filter resolver, localized placeholder names and the exception handler; the
        ''' code tolerates any of these calls returning Nothing.
        ''' </summary>
        Private _services As Services.IServicesFactory

#End Region

        Public Sub New(activitiesRepository As IActivitiesRepository,
                       businessesRepository As IBusinessesRepository,
                       departmentsRepository As IDepartmentsRepository,
                       workplacesRepository As IWorkplacesRepository,
                       Services As Services.IServicesFactory)
            If activitiesRepository Is Nothing Then Throw New ArgumentNullException("Activities")
            If businessesRepository Is Nothing Then Throw New ArgumentNullException(NameOf(businessesRepository))
            If departmentsRepository Is Nothing Then Throw New ArgumentNullException(NameOf(departmentsRepository))
            If workplacesRepository Is Nothing Then Throw New ArgumentNullException(NameOf(workplacesRepository))
            If Services Is Nothing Then Throw New ArgumentNullException(NameOf(Services))

            _activitiesRepository = activitiesRepository
            _businessesRepository = businessesRepository
            _departmensRepository = departmentsRepository
            _workplacesRepository = workplacesRepository

            _services = Services
        End Sub

        ''' <summary>
        ''' Placeholder entries are real objects, so an "all" choice at any level counts as a
        ''' selection and allows saving.
        ''' </summary>
        Public ReadOnly Property CanSaveAssignment As Boolean
            Get
                Return _selectedBusiness IsNot Nothing AndAlso _selectedDepartment IsNot Nothing AndAlso _selectedWorkplace IsNot Nothing AndAlso _selectedActivity IsNot Nothing
            End Get
        End Property

#Region "Businesses"

        Private _businesses As IList(Of Business) = New Business() {}
        Public Property Businesses As IList(Of Business)
            Get
                Return _businesses
            End Get
            Set
                ' Lists compare by reference here, so each load, which builds new lists, always
                ' passes this check.
                If Not Object.Equals(_businesses, value) Then
                    Dim oldSelBusiness = _selectedBusiness
                    ' Nothing becomes an empty array so the FirstOrDefault below, HasBusinesses
                    ' and SetSelection never see a null list.
                    value = If(value, New Business() {})
                    _businesses = value
                    OnPropertyChanged(NameOf(Businesses))
                    OnPropertyChanged(NameOf(HasBusinesses))
                    ' The selection is compared with its earlier value in case a handler of the
                    ' notifications above already picked one. If none did, the first entry is
                    ' chosen, which is the "all" placeholder whenever it was added, since the
                    ' loaders put it at index 0.
                    If Object.Equals(_selectedBusiness, oldSelBusiness) Then SelectedBusiness = value.FirstOrDefault()
                End If
            End Set
        End Property

        Private _selectedBusiness As Business
        Public Property SelectedBusiness As Business
            Get
                Return _selectedBusiness
            End Get
            Set
                If Not Object.Equals(_selectedBusiness, value) Then
                    _selectedBusiness = value
                    OnPropertyChanged(NameOf(SelectedBusiness))
                    OnPropertyChanged(NameOf(SelectedBusinessId))
                    OnPropertyChanged(NameOf(CanSaveAssignment))
                    ' Setting the departments selects their first entry, but if that entry is the
                    ' same object as before, SelectedDepartment does not change and would not
                    ' re-filter. The two calls below make sure workplaces and activities follow
                    ' the new business either way.
                    SetBusinessDepartments()
                    SetWorkplaces()
                    SetActivities()
                End If
            End Set
        End Property

        Public Property SelectedBusinessId As Guid
            Get
                ' With no selection this falls back to Guid.Empty, the same value as the
                ' placeholder entry, so the two cannot be told apart through this property.
                Return If(_selectedBusiness?.BusinessUID, Guid.Empty)
            End Get
            Set
                ' An identifier not in the list selects Nothing, which empties the departments,
                ' workplaces and activities through the cascade.
                If SelectedBusinessId <> value Then SelectedBusiness = _businesses?.FirstOrDefault(Function(x) x.BusinessUID = value)
            End Set
        End Property

        Public ReadOnly Property HasBusinesses As Boolean
            Get
                Return _businesses IsNot Nothing AndAlso _businesses.Count > 0
            End Get
        End Property

#End Region

#Region "Departments"

        Private _departments As IList(Of Department) = New Department() {}
        Public Property Departments As IList(Of Department)
            Get
                Return _departments
            End Get
            Set
                If Not Object.Equals(_departments, value) Then
                    Dim oldSelDepartment = _selectedDepartment
                    value = If(value, New Department() {})
                    _departments = value
                    OnPropertyChanged(NameOf(Departments))
                    ' As with businesses, the first department is selected unless a change handler
                    ' already chose one; with an empty list this clears the selection.
                    If Object.Equals(_selectedDepartment, oldSelDepartment) Then SelectedDepartment = value.FirstOrDefault()
                End If
            End Set
        End Property

        Private _selectedDepartment As Department
        Public Property SelectedDepartment As Department
            Get
                Return _selectedDepartment
            End Get
            Set
                If Not Object.Equals(_selectedDepartment, value) Then
                    _selectedDepartment = value
                    OnPropertyChanged(NameOf(SelectedDepartment))
                    OnPropertyChanged(NameOf(SelectedDepartmentId))
                    ' HasDepartments is announced from the selection setter rather than from the
                    ' Departments setter.
                    OnPropertyChanged(NameOf(HasDepartments))
                    OnPropertyChanged(NameOf(CanSaveAssignment))
                    SetWorkplaces()
                    SetActivities()
                End If
            End Set
        End Property

        Public Property SelectedDepartmentId As Guid
            Get
                Return If(_selectedDepartment?.DepartmentUID, Guid.Empty)
            End Get
            Set
                If SelectedDepartmentId <> value Then SelectedDepartment = _departments?.FirstOrDefault(Function(x) x.DepartmentUID = value)
            End Set
        End Property

        Public ReadOnly Property HasDepartments As Boolean
            Get
                Return _departments IsNot Nothing AndAlso _departments.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Master copy filled by the load methods and never shown directly; SetBusinessDepartments
        ''' derives Departments from it.
        ''' </summary>
        Private _allDepartments As IList(Of Department)

        Private Sub SetBusinessDepartments()
            ' With no business or no loaded departments the list is emptied, which through the
            ' Departments setter also clears SelectedDepartment.
            If _selectedBusiness Is Nothing OrElse _allDepartments Is Nothing OrElse _allDepartments.Count = 0 Then
                Me.Departments = New Department() {}
                Return
            End If

            ' The "all businesses" placeholder has Guid.Empty, and selecting it turns the business
            ' filter off so every department stays.
            Dim filterBusinessByUID = _selectedBusiness.BusinessUID <> Guid.Empty
            ' A department is kept if its Businesses contains Guid.Empty or the selected business.
            ' The department placeholder carries {Guid.Empty}, so it always survives. Example:
            ' with business B1 selected, a department listing {B1, B2} is kept and one listing
            ' only {B2} is dropped.
            Dim filteredDepartments As IList(Of Department) = _allDepartments.Where(Function(dep) (Not filterBusinessByUID OrElse dep.Businesses.Contains(Guid.Empty) OrElse dep.Businesses.Contains(_selectedBusiness.BusinessUID))).ToList()
            Me.Departments = filteredDepartments
        End Sub

#End Region

#Region "Workplaces"

        Private _workplaces As IList(Of Workplace) = New Workplace() {}
        Public Property Workplaces As IList(Of Workplace)
            Get
                Return _workplaces
            End Get
            Set
                If Not Object.Equals(_workplaces, value) Then
                    Dim oldWorkplace = _selectedWorkplace
                    _workplaces = value
                    OnPropertyChanged(NameOf(Workplaces))
                    ' Unlike the other list setters, a Nothing list is stored as is, and the
                    ' selection then becomes Nothing.
                    If Equals(oldWorkplace, _selectedWorkplace) Then SelectedWorkplace = If(value Is Nothing, Nothing, value.FirstOrDefault())
                End If
            End Set
        End Property

        Private _selectedWorkplace As Workplace
        Public Property SelectedWorkplace As Workplace
            Get
                Return _selectedWorkplace
            End Get
            Set
                If Not Object.Equals(_selectedWorkplace, value) Then
                    _selectedWorkplace = value
                    OnPropertyChanged(NameOf(SelectedWorkplace))
                    OnPropertyChanged(NameOf(CanSaveAssignment))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unfiltered workplaces from the last load; SetWorkplaces reads it on every business or
        ''' department change.
        ''' </summary>
        Private _allWorkplaces As IList(Of Workplace)

        Private Sub SetWorkplaces()
            ' Both a business and a department must be selected before any workplace is offered.
            If _selectedBusiness Is Nothing OrElse _selectedDepartment Is Nothing OrElse
                    _allWorkplaces Is Nothing OrElse _allWorkplaces.Count = 0 Then
                Workplaces = New Workplace() {}
                Return
            End If

            Dim filterBusinessByUID = _selectedBusiness.BusinessUID <> Guid.Empty
            Dim filterDepartmentByUID = _selectedDepartment.DepartmentUID <> Guid.Empty
            ' VB gives AndAlso precedence over OrElse, so this reads: placeholder OrElse (business
            ' test AndAlso department test). A Guid.Empty on the workplace side matches any
            ' selection. Example: with B1 and D1 selected, a workplace with B1 and Guid.Empty is
            ' kept, and one with B2 and D1 is dropped.
            Dim filteredWorkplaces = _allWorkplaces.Where(Function(wp)
                                                              Return wp.WorkplaceUID = Guid.Empty OrElse
                                                                      (Not filterBusinessByUID OrElse wp.BusinessUID = Guid.Empty OrElse wp.BusinessUID = _selectedBusiness.BusinessUID) AndAlso
                                                                      (Not filterDepartmentByUID OrElse wp.DepartmentUID = Guid.Empty OrElse wp.DepartmentUID = _selectedDepartment.DepartmentUID)
                                                          End Function).ToList()
            Me.Workplaces = filteredWorkplaces
        End Sub

#End Region

#Region "Activities"

        Private _activities As IList(Of Activity) = New Activity() {}
        Public Property Activities As IList(Of Activity)
            Get
                Return _activities
            End Get
            Set
                If Not Object.Equals(_activities, value) Then
                    Dim oldActivity = _selectedActivity
                    _activities = value
                    OnPropertyChanged(NameOf(Activities))
                    If Equals(_selectedActivity, oldActivity) Then SelectedActivity = If(value Is Nothing, Nothing, value.FirstOrDefault())
                End If
            End Set
        End Property

        Private _selectedActivity As Activity
        Public Property SelectedActivity As Activity
            Get
                Return _selectedActivity
            End Get
            Set
                If Not Object.Equals(_selectedActivity, value) Then
                    _selectedActivity = value
                    OnPropertyChanged(NameOf(SelectedActivity))
                    OnPropertyChanged(NameOf(CanSaveAssignment))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unfiltered activities from the last load; SetActivities reads it on every business or
        ''' department change.
        ''' </summary>
        Private _allActivities As IList(Of Activity)

        Private Sub SetActivities()
            If _selectedBusiness Is Nothing OrElse _selectedDepartment Is Nothing OrElse
                    _allActivities Is Nothing OrElse _allActivities.Count = 0 Then
                Activities = New Activity() {}
                Return
            End If

            Dim filterBusinessByUID = _selectedBusiness.BusinessUID <> Guid.Empty
            Dim filterDepartmentByUID = _selectedDepartment.DepartmentUID <> Guid.Empty
            ' An activity is kept if a single one of its Assignments matches both the business and
            ' the department tests, so matches spread over two assignments do not count. The
            ' placeholder's Guid.Empty short-circuits the test, so its Assignments is never read.
            Dim filteredActivities = _allActivities.Where(Function(act)
                                                              Return act.ActivityUID = Guid.Empty OrElse act.Assignments.FirstOrDefault(Function(ass) (Not filterBusinessByUID OrElse ass.BusinessUID = Guid.Empty OrElse ass.BusinessUID = _selectedBusiness.BusinessUID) AndAlso (Not filterDepartmentByUID OrElse ass.DepartmentUID = Guid.Empty OrElse ass.DepartmentUID = _selectedDepartment.DepartmentUID)) IsNot Nothing
                                                          End Function).ToList()
            Me.Activities = filteredActivities
        End Sub

#End Region

        ''' <summary>
        ''' Sets the initially selected values.
        ''' </summary>
        Public Sub SetSelection(businessId As Guid, departmentId As Guid, workplaceId As Guid, activityId As Guid)
            ' Business goes first because selecting it cascades and resets department, workplace
            ' and activity to their first entries. The steps below then override those defaults,
            ' so the order cannot be changed.
            Dim selBusiness = If(_businesses Is Nothing, Nothing, _businesses.FirstOrDefault(Function(x) x.BusinessUID = businessId))
            ' An identifier that is not found leaves the current selection, and for lower levels
            ' the cascaded first entry, in place.
            If selBusiness IsNot Nothing Then SelectedBusiness = selBusiness

            ' Department, workplace and activity are looked up in the unfiltered master lists, so
            ' the chosen item may not appear in the filtered list currently shown.
            Dim selDepartment = If(_allDepartments Is Nothing, Nothing, _allDepartments.FirstOrDefault(Function(x) x.DepartmentUID = departmentId))
            If selDepartment IsNot Nothing Then SelectedDepartment = selDepartment

            Dim selWorkplace = If(_allWorkplaces Is Nothing, Nothing, _allWorkplaces.FirstOrDefault(Function(x) x.WorkplaceUID = workplaceId))
            If selWorkplace IsNot Nothing Then SelectedWorkplace = selWorkplace

            Dim selActivity = If(_allActivities Is Nothing, Nothing, _allActivities.FirstOrDefault(Function(x) x.ActivityUID = activityId))
            If selActivity IsNot Nothing Then SelectedActivity = selActivity
        End Sub

#Region "Loading data"

#Region "Async"

        ''' <summary>
        ''' Runs on a worker thread from LoadDataAsync. The flags decide, per level, whether an
        ''' "all" placeholder heads the list.
        ''' </summary>
        Private Function GetData(emptyGuidBusinessOk As Boolean, emptyGuidDepartmentOk As Boolean, emptyGuidWorkplaceOk As Boolean, emptyGuidActivityOk As Boolean) As Tuple(Of IList(Of Business), IList(Of Department), IList(Of Workplace), IList(Of Activity))
            ' Without a filter resolver, or when it returns Nothing, a single Guid.Empty is passed
            ' to the repositories as the id list.
            Dim businessIds = If(_services.GetFilterResolver()?.GetBusinesses(), New Guid() {Guid.Empty})
            Dim departmentIds = If(_services.GetFilterResolver()?.GetDepartments(), New Guid() {Guid.Empty})

            Return New Tuple(Of IList(Of Business), IList(Of Department), IList(Of Workplace), IList(Of Activity))(
                GetBusinesses(emptyGuidBusinessOk, businessIds),
                GetDepartments(emptyGuidDepartmentOk, departmentIds),
                GetWorkplaces(emptyGuidWorkplaceOk, businessIds, departmentIds),
                GetActivities(emptyGuidActivityOk, businessIds, departmentIds))
        End Function

        ''' <summary>
        ''' Always adds the placeholders at every level. The id lists passed on come from the loaded
        ''' businesses and departments, deduplicated, and include the placeholders' Guid.Empty.
        ''' </summary>
        Private Function GetAllAssignmentsData() As Tuple(Of IList(Of Business), IList(Of Department), IList(Of Workplace), IList(Of Activity))
            Dim allBusinesses = GetAllBusinesses()
            Dim allDepartments = GetAllDepartments()

            Return Tuple.Create(allBusinesses, allDepartments, GetWorkplaces(True, allBusinesses.Select(Function(s) s.BusinessUID).Distinct(), allDepartments.Select(Function(s) s.DepartmentUID).Distinct()), GetActivities(True, allBusinesses.Select(Function(s) s.BusinessUID).Distinct(), allDepartments.Select(Function(s) s.DepartmentUID).Distinct()))
        End Function

        Public Async Function LoadDataAsync(emptyGuidBusinessOk As Boolean, emptyGuidDepartmentOk As Boolean, emptyGuidWorkplaceOk As Boolean, emptyGuidActivityOk As Boolean) As Task
            Try
                ' A counter rather than a flag, so overlapping loads stay busy until the last one
                ' ends. The Finally block always balances it, even on failure.
                BusyOperations += 1

                ' The repository calls run off the calling thread; only the results are applied
                ' after the await.
                Dim newItems = Await Task.Run(Function() GetData(emptyGuidBusinessOk, emptyGuidDepartmentOk, emptyGuidWorkplaceOk, emptyGuidActivityOk))

                ' Department visibility by selected business
                _allDepartments = newItems.Item2
                ' Workplace visibility by selected business
                _allWorkplaces = newItems.Item3
                ' Activity visibility by selected department
                _allActivities = newItems.Item4

                ' Assigned last on purpose: setting Businesses triggers the selection cascade,
                ' which filters from the master lists above. Assigned earlier, the filters would
                ' read the previous load's data.
                Businesses = newItems.Item1
            Catch ex As Exception
                ' Errors are handed to the exception handler, if any, and the lists keep their
                ' previous contents; with no handler the failure passes silently.
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData, ex, "LoadDataAsync")
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function LoadAllAssignmentsDataAsync() As Task
            Try
                BusyOperations += 1

                Dim newItems = Await Task.Run(Function() GetAllAssignmentsData())

                ' Department visibility by selected business
                _allDepartments = newItems.Item2
                ' Workplace visibility by selected business
                _allWorkplaces = newItems.Item3
                ' Activity visibility by selected department
                _allActivities = newItems.Item4

                ' Same ordering as in LoadDataAsync: the master lists must be in place before the
                ' cascade starts.
                Businesses = newItems.Item1
            Catch ex As Exception
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData, ex, "LoadAllAssignmentsDataAsync")
            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region

        Private Function GetBusinesses(emptyGuidBusinessOk As Boolean, businessIds As IEnumerable(Of Guid)) As IList(Of Business)
            Dim result As New List(Of Business)()
            If emptyGuidBusinessOk Then
                result.Add(New Business() With {
                     .BusinessUID = Guid.Empty,
                     .Name = _services.GetLocalizationService()?.AllBusinesses
                 })
            End If
            ' Repository entries are ordered by SortId, then Name, after the placeholder, which
            ' therefore stays first.
            result.AddRange(_businessesRepository.GetBusinesses(businessIds, False, False).OrderBy(Function(bus) bus.SortId).ThenBy(Function(bus) bus.Name))

            Return result
        End Function

        Private Function GetAllBusinesses() As IList(Of Business)
            Dim result As New List(Of Business)()
            result.Add(New Business() With {
                     .BusinessUID = Guid.Empty,
                     .Name = _services.GetLocalizationService()?.AllBusinesses
                 })
            ' Unlike GetBusinesses, no id filter is applied and the placeholder is always added.
            result.AddRange(_businessesRepository.GetAllBusinesses(False).OrderBy(Function(bus) bus.SortId).ThenBy(Function(bus) bus.Name))
            Return result
        End Function

        Private Function GetDepartments(emptyDepartmentOk As Boolean, departmentIds As IEnumerable(Of Guid)) As IList(Of Department)
            Dim result As New List(Of Department)()
            If emptyDepartmentOk Then
                ' Businesses = {Guid.Empty} lets this placeholder pass SetBusinessDepartments for
                ' any selected business.
                result.Add(New Department() With {
                                .Businesses = New Guid() {Guid.Empty},
                                .DepartmentUID = Guid.Empty,
                                .Name = _services.GetLocalizationService()?.AllDepartments
                                })
            End If
            result.AddRange(_departmensRepository.GetDepartments(departmentIds, False, False).OrderBy(Function(dep) dep.SortId).ThenBy(Function(dep) dep.Name))

            Return result
        End Function

        Private Function GetAllDepartments() As IList(Of Department)
            Dim result As New List(Of Department)()
            result.Add(New Department() With {
                                .Businesses = New Guid() {Guid.Empty},
                                .DepartmentUID = Guid.Empty,
                                .Name = _services.GetLocalizationService()?.AllDepartments
                                })

            result.AddRange(_departmensRepository.GetAllDepartments(False).OrderBy(Function(dep) dep.SortId).ThenBy(Function(dep) dep.Name))
            Return result
        End Function

        Private Function GetWorkplaces(emptyWorkplaceOk As Boolean, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As IList(Of Workplace)
            Dim result As New List(Of Workplace)()
            If emptyWorkplaceOk Then
                ' Empty business, department and workplace identifiers make this placeholder pass
                ' every workplace filter.
                result.Add(New Workplace() With {
                                .BusinessUID = Guid.Empty,
                                .DepartmentUID = Guid.Empty,
                                .Name = _services.GetLocalizationService()?.AllWorkplaces,
                                .WorkplaceUID = Guid.Empty
                                })
            End If
            result.AddRange(_workplacesRepository.GetWorkplaces(businessIds, departmentIds, False).OrderBy(Function(workplace) workplace.SortId).ThenBy(Function(workplace) workplace.Name))

            Return result
        End Function

        Private Function GetActivities(emptyActivityOk As Boolean, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As IList(Of Activity)
            Dim result As New List(Of Activity)()
            If emptyActivityOk Then
                result.Add(New Activity() With {
                                .ActivityUID = Guid.Empty,
                                .Name = _services.GetLocalizationService()?.AllActivities
                                })
            End If
            ' Activities are ordered like the other lists, so the placeholder, when added, is the
            ' default first selection.
            result.AddRange(_activitiesRepository.GetActivities(businessIds, departmentIds, False).OrderBy(Function(act) act.SortId).ThenBy(Function(act) act.Name))

            Return result
        End Function

#End Region

    End Class

End Namespace
