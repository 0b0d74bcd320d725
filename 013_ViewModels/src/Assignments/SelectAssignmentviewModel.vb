' Lets a user pick a business and a department for an assignment, loading both lists from the
' repository off the calling thread. InitializeAsync must be awaited before the lists hold
' anything; until then they are empty collections. Each selection setter writes its value straight
' into the owned Assignment object. It also raises change notifications for the read-only flags
' derived from the two selections, so bound views refresh them.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Models.Assignment

Namespace Assignments
Partial Public Class SelectAssignmentViewModel
    Inherits ViewModelBase

    Private _repository As IAssignmentUnitOfWork
    Private _exceptionHandler As Services.IExceptionHandler
    Private _localizationService As Services.IViewModelStringsService

    ''' <summary>
    ''' Only the repository is required. The exception handler and localization service may be
    ''' Nothing, in which case load failures are swallowed without any report.
    ''' </summary>
    Public Sub New(
        repository As IAssignmentUnitOfWork,
        Optional exceptionHandler as Services.IExceptionHandler = Nothing,
        Optional localizationService as Services.IViewModelStringsService = Nothing)

        If repository Is Nothing Then
            Throw New ArgumentNullException(NameOf(repository))
        End If

        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
    End Sub

    Private _businesses As New ObservableCollection(Of Business)
    Public Property Businesses As ObservableCollection(Of Business)
        Get
            Return _businesses
        End Get
        Set(value As ObservableCollection(Of Business))
            ' Assigning the same collection instance raises no notification. LoadAssignmentsAsync
            ' always passes a new collection, so every successful load notifies.
            If Not Equals(_businesses, value)
                _businesses = value
                OnPropertyChanged(NameOf(Businesses))
            End If
        End Set
    End Property

    Private _selectedBusiness As Business
    Public Property SelectedBusiness As Models.Assignment.Business
        Get
            Return _selectedBusiness
        End Get
        Set(value As Models.Assignment.Business)
            If Not Equals(_selectedBusiness, value)
                _selectedBusiness = value
                ' The choice is copied into Assignment immediately, so no separate commit step
                ' exists. The extra notifications cover the flags, which have no setters of their
                ' own to raise them.
                _assignment.Business = value

                OnPropertyChanged(NameOf(SelectedBusiness))
                OnPropertyChanged(NameOf(IsBusinessSelected))
                OnPropertyChanged(NameOf(IsAssignmentSelected))
            End If
        End Set
    End Property

    Public ReadOnly Property IsBusinessSelected As Boolean
        Get
            Return _selectedBusiness IsNot Nothing
        End Get
    End Property


    Private _departments As New ObservableCollection(Of Department)
    Public Property Departments As ObservableCollection(Of Department)
        Get
            Return _departments
        End Get
        Set(value As ObservableCollection(Of Models.Assignment.Department))
            If Not Equals(_departments, value)
                _departments = value
                OnPropertyChanged(NameOf(Departments))
            End If
        End Set
    End Property


    Private _selectedDepartment As Department
    Public Property SelectedDepartment As Department
        Get
            Return _selectedDepartment
        End Get
        Set(value As Department)
            If Not Equals(_selectedDepartment, value)
                _selectedDepartment = value
                ' Mirrors SelectedBusiness: the department is stored in Assignment and both
                ' dependent flags are re-announced.
                _assignment.Department = value

                OnPropertyChanged(NameOf(SelectedDepartment))
                OnPropertyChanged(NameOf(IsDepartmentSelected))
                OnPropertyChanged(NameOf(IsAssignmentSelected))
            End If
        End Set
    End Property

    Public ReadOnly Property IsDepartmentSelected As Boolean
        Get
            Return _selectedDepartment IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsAssignmentSelected As Boolean
        Get
            ' A business chosen with the department still Nothing gives False; both selections are
            ' needed.
            Return IsBusinessSelected AndAlso IsDepartmentSelected
        End Get
    End Property


    ''' <summary>
    ''' Created once and never replaced, so callers holding this instance see every later selection
    ''' written into it.
    ''' </summary>
    Private _assignment As New Assignment
    Public ReadOnly Property Assignment As Assignment
        Get
            Return _assignment
        End Get
    End Property

#Region "Load"

    Private Function LoadAssignments() As Tuple(Of IEnumerable(Of Business), IEnumerable(Of Department))
        ' Runs synchronously and blocks; LoadAssignmentsAsync calls it on a worker thread.
        Dim businesses = _repository.Businesses.GetAllBusinesses(False)
            Dim departments = _repository.Departments.GetAllDepartments(False)
            Return Tuple.Create(businesses, departments)
    End Function

    Public Async Function InitializeAsync() As Task
        Await LoadAssignmentsAsync()
    End Function

    Private Async Function LoadAssignmentsAsync() As Task
        Try
            IsBusy = True

            ' The blocking repository calls run on a thread-pool thread. After the Await,
            ' execution resumes on the captured context, so the collection setters raise
            ' PropertyChanged there.
            Dim assignments = Await Task.Factory.StartNew(Function() LoadAssignments())

            Businesses = New ObservableCollection(Of Business)(assignments.Item1)
            Departments = New ObservableCollection(Of Department)(assignments.Item2)
        Catch ex As Exception
            ' If loading fails, the previous collections stay as they were. A Nothing localization
            ' service passes Nothing as the message, and a Nothing handler drops the error
            ' entirely.
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingAssignments, ex, NameOf(LoadAssignmentsAsync))
        Finally
            ' Cleared on both success and failure, so the busy state cannot stay set after an
            ' exception.
            IsBusy = False
        End Try
    End Function

#End Region


End Class
End Namespace
