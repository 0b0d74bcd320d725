' Loads processes that have no PaidAt and whose Type is Canceled, filtered by business and
' department IDs and an optional date range, into a collection sorted by day and then customer
' name. Each date-filter setter also updates its paired field, raises notifications and starts a
' reload without awaiting it. A version counter lets only the newest load publish its result and
' clear IsBusy. Editing goes through an optional command, then re-reads the process to drop it
' once paid or refresh it in place.
Imports System.Collections.ObjectModel
Imports ViewModels.Services
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports IProcessListRepository = Models.CustomerManagement.ProcessList.IProcessListRepository
Imports Models.CustomerManagement.ProcessList
Imports Models.Repositories

Namespace CustomerManagement
Public Class OpenProcessesViewModel
    Inherits ViewModelBase

    Private _repository As IProcessListRepository
    Private _exceptionHandler As IExceptionHandler
    Private _processes As ObservableCollection(Of Process)
    Private _selectedProcess As Process
    Private _editProcessCommand As IEditProcessCommand

    Public Sub New(repository As IProcessListRepository,
                   exceptionHandler As IExceptionHandler,
                   businesses As IEnumerable(Of Guid),
                   departments As IEnumerable(Of Guid),
                   Optional editProcessCommand As IEditProcessCommand = Nothing)
        ' Only the repository is required; every use of the exception handler or edit command
        ' checks it for Nothing first.
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _exceptionHandler = exceptionHandler
        ' A Nothing business or department list becomes an empty list, and ToList snapshots the
        ' caller's sequence.
        _filterBusinesses = If(businesses, New Guid() {}).ToList
        _filterDepartments = If(departments, New Guid() {}).ToList
        _editProcessCommand = editProcessCommand
    End Sub

    Public Property Processes As ObservableCollection(Of Process)
        Get
            Return _processes
        End Get
        Set
            If Object.Equals(_processes, Value) Then Return
            _processes = Value
            OnPropertyChanged(NameOf(Processes))
        End Set
    End Property

    Public Property SelectedProcess As Process
        Get
            Return _selectedProcess
        End Get
        Set
            If Object.Equals(_selectedProcess, Value) Then Return
            _selectedProcess = Value
            OnPropertyChanged(NameOf(SelectedProcess))
            ' CanEditProcess depends on the selection, so bindings to it must be notified too.
            OnPropertyChanged(NameOf(CanEditProcess))
        End Set
    End Property

    Public ReadOnly Property CanEditProcess As Boolean
        Get
            Return _selectedProcess IsNot Nothing AndAlso _editProcessCommand IsNot Nothing
        End Get
    End Property

#Region "Filter"

    Private _filterStartDate As Boolean
    Public Property FilterStartDate As Boolean
        Get
            Return _filterStartDate
        End Get
        Set
            If Value = _filterStartDate Then Return
            _filterStartDate = Value
            OnPropertyChanged(NameOf(FilterStartDate))
            ' Turning the flag on sets the start to January 1 of the current year, and turning it
            ' off clears it. The backing field is written directly so the StartDate setter doesn't
            ' run and start a second load.
            _startDate = If(Value, New Date(Date.Now.Year, 1, 1), CType(Nothing, Date?))
            OnPropertyChanged(NameOf(StartDate))
            TryLoadProcessesAsync()
        End Set
    End Property

    Private _startDate As Date?
    Public Property StartDate As Date?
        Get
            Return _startDate
        End Get
        Set
            If Not IsDifferent(Value, _startDate) Then Return
            _startDate = Value
            OnPropertyChanged(NameOf(StartDate))
            ' Setting a date turns the flag on and setting Nothing turns it off, written via the
            ' field to avoid re-entering FilterStartDate.
            _filterStartDate = Value.HasValue
            OnPropertyChanged(NameOf(FilterStartDate))
            TryLoadProcessesAsync()
        End Set
    End Property

    Private _filterEndDate As Boolean
    Public Property FilterEndDate As Boolean
        Get
            Return _filterEndDate
        End Get
        Set
            If Value = _filterEndDate Then Return
            _filterEndDate = Value
            OnPropertyChanged(NameOf(FilterEndDate))
            ' Turning the flag on sets the end to December 31 of the current year.
            _endDate = If(Value, New Date(Date.Now.Year, 12, 31), CType(Nothing, Date?))
            OnPropertyChanged(NameOf(EndDate))
            TryLoadProcessesAsync()
        End Set
    End Property

    Private _endDate As Date?
    Public Property EndDate As Date?
        Get
            Return _endDate
        End Get
        Set
            If Not IsDifferent(Value, _endDate) Then Return
            _endDate = Value
            OnPropertyChanged(NameOf(EndDate))
            _filterEndDate = Value.HasValue
            OnPropertyChanged(NameOf(FilterEndDate))
            TryLoadProcessesAsync()
        End Set
    End Property

    Private _filterBusinesses As IEnumerable(Of Guid)

    Private _filterDepartments As IEnumerable(Of Guid)

    ''' <summary>
    ''' The dates are captured when the query is built, so a running load keeps the range it started
    ''' with.
    ''' </summary>
    Private Class Query
        Implements IQuery(Of Process)

        Private _endDate As Date?

        Private _startDate As Date?

        Public Sub New(startDate As Date?, endDate As Date?)
            _endDate = endDate
            _startDate = startDate
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Process, Boolean)) Implements IQuery(Of Process).AsExpression
            ' Both bounds are inclusive: a process whose Day equals the start or end date passes,
            ' and a Nothing bound sets no limit.
            Return Function(x) x.PaidAt Is Nothing AndAlso
                                x.Type = Process.Types.Canceled AndAlso
                                (_startDate Is Nothing OrElse _startDate.Value <= x.Day) AndAlso
                                (_endDate Is Nothing OrElse _endDate.Value >= x.Day)
        End Function
    End Class
#End Region


#Region "EditProcessAsync"

    Public Async Function EditProcessAsync() As Task
        ' OrElse stops before the command is called when CanEditProcess is False, and a False
        ' result from EditProcess also ends the method.
        If Not CanEditProcess OrElse Not _editProcessCommand.EditProcess(_selectedProcess.ProcessUID) Then Return
        Try
            IsBusy = True
            ' The selected process is captured so that changing the selection during the await
            ' doesn't change which item is updated or removed.
            Dim necessaryProcess = _selectedProcess
            Dim editedProcess As Process = Await Task.Factory.StartNew(Function() _repository.GetProcess(necessaryProcess.ProcessUID))
            ' A paid process is removed from the list. Otherwise the existing instance is updated
            ' so bindings keep the same object. A Nothing result leaves the list unchanged.
            If editedProcess?.PaidAt IsNot Nothing Then
                _processes.Remove(necessaryProcess)
            ElseIf editedProcess IsNot Nothing Then
                necessaryProcess.CopyFrom(editedProcess)
            End If
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Bearbeiten des Vorgangs", ex, NameOf(EditProcessAsync))
        Finally
            IsBusy = False
        End Try
    End Function

#End Region

#Region "LoadProcessesAsync"

    ''' <summary>
    ''' The Async Sub lets setters start a load without awaiting it, and LoadProcessesAsync catches
    ''' its own errors.
    ''' </summary>
    Private Async Sub TryLoadProcessesAsync()
        Await LoadProcessesAsync()
    End Sub

    Private _loadVersion As Integer

    Public Async Function LoadProcessesAsync() As Task
        ' If loads 1 and 2 overlap and load 1 finishes last, its version 1 no longer equals 2, so
        ' its result is dropped.
        _loadVersion += 1
        Dim version = _loadVersion
        Try
            IsBusy = True
            Dim loaded = Await Task.Factory.StartNew(AddressOf GetProcesses)
            If version = _loadVersion Then Processes = loaded
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Laden der Vorgänge", ex, NameOf(LoadProcessesAsync))
        Finally
            ' Only the newest load clears IsBusy, so the indicator stays on while a later load is
            ' still running.
            If version = _loadVersion Then IsBusy = False
        End Try
    End Function

    Private Function GetProcesses() As ObservableCollection(Of Process)
        ' This runs on a background thread through StartNew, and the sorted result replaces the
        ' whole Processes collection.
        Dim sortedProcesses = _repository.GetProcesses(_filterBusinesses, _filterDepartments, New Query(_startDate, _endDate)) _
            .OrderBy(Function(x) x.Day) _
            .ThenBy(Function(x) x.CustomerName)
        Return New ObservableCollection(Of Process)(sortedProcesses)
    End Function

#End Region
End Class

End Namespace
