' Loads one employment's role assignments from a unit of work and exposes them as an observable
' list with a current selection. Adding or deleting assignments, or editing an assignment's valid
' time span, registers the change with the repository and sets HasUnsavedChanges until SaveChanges
' or SaveChangesAsync commits it. Loading sets the list first and the employment ID last.
' CanAddAssignment and CanDeleteAssignment therefore stay false until a load has finished, even a
' failed one. The exception handler and localization service are optional and are skipped when
' Nothing.
Imports System.Collections.ObjectModel
Imports ViewModels.Employments.Commands
Imports ViewModels.Employments.Queries
Imports ViewModels.Services
Imports Models.Employments
Imports Models.Repositories

Namespace Employments
Partial Public Class EmployeeRolesAssignmentsViewModel
    Inherits ViewModelBase
    Private _repository As IEmploymentsUnitOfWork
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    ''' <summary>
    ''' Only repository is required. Without a select-role command, CanAddAssignment stays false.
    ''' </summary>
    Public Sub New(repository As IEmploymentsUnitOfWork, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing, Optional selectEmployeeRoleCommand As ISelectEmployeeRoleCommand = Nothing)
        If repository Is Nothing Then Throw New ArgumentNullException("repository")
        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        _selectEmployeeRoleCommand = selectEmployeeRoleCommand
    End Sub

    ''' <summary>
    ''' Both Can properties depend on the employment ID, so both raise notifications when it
    ''' changes. Assigning the same ID raises nothing.
    ''' </summary>
    Private WriteOnly Property EmploymentUID As Guid
        Set(value As Guid)
            If _employmentUID <> value Then
                _employmentUID = value
                OnPropertyChanged("CanAddAssignment")
                OnPropertyChanged("CanDeleteAssignment")
            End If
        End Set
    End Property
    Private _employmentUID As Guid

    Private _selectEmployeeRoleCommand As ISelectEmployeeRoleCommand

#Region "Assignments"
    Public Property Assignments As ObservableCollection(Of EmployeeRoleAssignment)
        Get
            Return _assignments
        End Get
        Set(value As ObservableCollection(Of EmployeeRoleAssignment))
            ' Handlers are removed from the old collection's items before the swap, so replaced
            ' assignments stop flagging the repository and the unsaved state.
            If Not Object.Equals(_assignments, value) Then
                If _assignments IsNot Nothing Then
                    For Each e In _assignments
                        RemoveHandler e.ValidTimeSpanChanged, AddressOf Assignment_ValidTimeSpandChanged
                    Next
                End If
                _assignments = value
                If _assignments IsNot Nothing Then
                    For Each e In _assignments
                        AddHandler e.ValidTimeSpanChanged, AddressOf Assignment_ValidTimeSpandChanged
                    Next
                End If
                OnPropertyChanged("Assignments")
                ' The selection moves to the first assignment, or to Nothing for an empty or
                ' missing collection.
                SelectedAssignment = If(value Is Nothing, Nothing, value.FirstOrDefault())
            End If
        End Set
    End Property
    Private _assignments As ObservableCollection(Of EmployeeRoleAssignment)
    Public Property SelectedAssignment As EmployeeRoleAssignment
        Get
            Return _selectedAssignment
        End Get
        Set(value As EmployeeRoleAssignment)
            If Not Object.Equals(_selectedAssignment, value) Then
                _selectedAssignment = value
                OnPropertyChanged("SelectedAssignment")
                OnPropertyChanged("CanDeleteAssignment")
            End If
        End Set
    End Property
    Private _selectedAssignment As EmployeeRoleAssignment

    ''' <summary>
    ''' Marking the sender changed in the repository lets the next SaveChanges persist the time-span
    ''' edit.
    ''' </summary>
    Private Sub Assignment_ValidTimeSpandChanged(sender As EmployeeRoleAssignment)
        _repository.RoleAssignments.MarkAsChanged(sender)
        HasUnsavedChanges = True
    End Sub

    Public ReadOnly Property CanAddAssignment As Boolean
        Get
            ' Comparing a Guid with Nothing tests against Guid.Empty, which is the value before
            ' any load.
            Return _employmentUID <> Nothing AndAlso _selectEmployeeRoleCommand IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property CanDeleteAssignment As Boolean
        Get
            Return _employmentUID <> Nothing AndAlso _selectedAssignment IsNot Nothing
        End Get
    End Property
    Public Sub AddAssignment()
        If CanAddAssignment Then
            ' The command receives the RoleUIDs already in the list, or Nothing if no list is
            ' loaded. If it returns Nothing, nothing is added.
            Dim role As EmployeeRole = _selectEmployeeRoleCommand.GetRole(_assignments?.Select(Function(x) x.RoleUID))
            If role IsNot Nothing Then
                ' The new assignment gets a fresh GUID and copies the role's display fields. It is
                ' then added to the repository and the list, subscribed, and selected.
                Dim assignment As New EmployeeRoleAssignment() With {.AssignmentUID = Guid.NewGuid(), .EmploymentUID = _employmentUID, .RoleColor = role.Color, .RoleName = role.Name, .RoleSortId = role.SortId, .RoleUID = role.RoleUID}
                _repository.RoleAssignments.Add(assignment)
                _assignments.Add(assignment)
                AddHandler assignment.ValidTimeSpanChanged, AddressOf Assignment_ValidTimeSpandChanged
                HasUnsavedChanges = True
                SelectedAssignment = assignment
            End If
        End If
    End Sub
    Public Sub DeleteSelectedAssignment()
        If CanDeleteAssignment Then
            ' The assignment is captured first so the same object is deleted from the repository
            ' and removed from the list.
            Dim assignment = _selectedAssignment
            _repository.RoleAssignments.Delete(assignment)
            _assignments.Remove(assignment)
            HasUnsavedChanges = True
            ' If the selection was changed during Remove, for example by a bound view, that choice
            ' is kept. Otherwise the first remaining item, or Nothing, is selected.
            SelectedAssignment = If(_selectedAssignment Is assignment, _assignments?.FirstOrDefault(), _selectedAssignment)
        End If
    End Sub
    Public Sub LoadRoles(employmentUID As Guid)
        Try
            IsBusy = True
            Assignments = GetRoles(employmentUID)
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, "LoadRoles")
            ' After a reported failure the list is replaced with an empty one, so the previous
            ' employment's assignments do not stay shown.
            Assignments = New ObservableCollection(Of EmployeeRoleAssignment)
        Finally
            IsBusy = False
            ' Running in Finally sets the new employment ID even when loading failed.
            Me.EmploymentUID = employmentUID
        End Try
    End Sub
    Private Function GetRoles(employmentUID As Guid) As ObservableCollection(Of EmployeeRoleAssignment)
        Dim query As New GetEmployeeRoleAssignmentsQuery(employmentUID)
        ' Sorted by RoleSortId, then RoleName. For example, (2,B), (1,C), (1,A) become (1,A),
        ' (1,C), (2,B).
        Dim data = _repository.RoleAssignments.GetItems(query).OrderBy(Function(x) x.RoleSortId).ThenBy(Function(x) x.RoleName)
        Return New ObservableCollection(Of EmployeeRoleAssignment)(data)
    End Function
    Public Async Function LoadRolesAsync(employmentUID As Guid) As Task
        Try
            IsBusy = True
            ' GetRoles runs in a started task. Assignments is set after the Await, once the query
            ' has finished.
            Assignments = Await Task.Factory.StartNew(Function() GetRoles(employmentUID))
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, "LoadRolesAsync")
            Assignments = New ObservableCollection(Of EmployeeRoleAssignment)
        Finally
            IsBusy = False
            Me.EmploymentUID = employmentUID
        End Try
    End Function
#End Region

#Region "Save"
    Public Property HasUnsavedChanges As Boolean
        Get
            Return _hasUnsavedChanges
        End Get
        Set(value As Boolean)
            If _hasUnsavedChanges <> value Then
                _hasUnsavedChanges = value
                OnPropertyChanged("HasUnsavedChanges")
            End If
        End Set
    End Property
    Private _hasUnsavedChanges As Boolean = False
    Public Sub SaveChanges()
        Try
            IsBusy = True
            _repository.SaveChanges()
            ' Reached only if SaveChanges did not throw. On failure the flag stays true and the
            ' edits remain pending.
            HasUnsavedChanges = False
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, "SaveChanges")
        Finally
            IsBusy = False
        End Try
    End Sub
    Public Async Function SaveChangesAsync() As Task
        Try
            IsBusy = True
            ' The commit runs in a started task. An exception from it surfaces at the Await and is
            ' handled below.
            Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
            HasUnsavedChanges = False
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, "SaveChangesAsync")
        Finally
            IsBusy = False
        End Try
    End Function
#End Region


End Class
End Namespace
