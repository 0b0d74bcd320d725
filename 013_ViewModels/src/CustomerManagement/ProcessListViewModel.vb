' Lets a view list customer processes, filter them and open one for editing. The date range, the
' business and department filters and five Show flags form the query state. LoadProcessesAsync
' turns that state into a query on a background task and publishes the sorted result through
' Processes. EditProcess passes the ProcessUID of SelectedProcess to the injected edit command.
' Errors from loading and editing go to the optional exception handler rather than up to the
' caller.
Imports Models.CustomerManagement.ProcessList
Imports Models.Repositories
Imports ViewModels.Services

Namespace CustomerManagement

    Partial Public Class ProcessListViewModel
        Inherits ViewModelBase

        Private _repository As IProcessListRepository
        Private _exceptionHandler As IExceptionHandler

        ''' <summary>
        ''' Only the repository is required. The exception handler and edit command may be Nothing:
        ''' every use of them is null-guarded, so errors are then swallowed and editing does
        ''' nothing.
        ''' </summary>
        Public Sub New(repository As IProcessListRepository, exceptionHandler As IExceptionHandler, editProcessCommand As IEditProcessCommand)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            _repository = repository
            _exceptionHandler = exceptionHandler
            _editProcessCommand = editProcessCommand
        End Sub

        Public Property Processes As IEnumerable(Of Process)
            Get
                Return _processes
            End Get
            Set(ByVal value As IEnumerable(Of Process))
                ' Object.Equals compares collections by reference, so each load raises
                ' PropertyChanged, because GetProcesses always returns a new list.
                If Not Object.Equals(_processes, value) Then
                    _processes = value
                    OnPropertyChanged(NameOf(Processes))
                End If
            End Set
        End Property
        Private _processes As IEnumerable(Of Process)

        Public Property SelectedProcess As Process
            Get
                Return _selectedProcess
            End Get
            Set(ByVal value As Process)
                If Not Object.Equals(_selectedProcess, value) Then
                    _selectedProcess = value
                    OnPropertyChanged(NameOf(SelectedProcess))
                End If
            End Set
        End Property
        Private _selectedProcess As Process

        Public Property StartDate As Date
            Get
                Return _startDate
            End Get
            Set(ByVal value As Date)
                If _startDate <> value Then
                    _startDate = value
                    OnPropertyChanged(NameOf(StartDate))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 1 January two years before the current year, so if the current year is Y,
        ''' the range starts at 1 January of Y-2.
        ''' </summary>
        Private _startDate As Date = New Date(Date.Now.Year - 2, 1, 1)

        Public Property EndDate As Date
            Get
                Return _endDate
            End Get
            Set(ByVal value As Date)
                If _endDate <> value Then
                    _endDate = value
                    OnPropertyChanged(NameOf(EndDate))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Defaults to today's date with its time part removed, and the query compares against it
        ''' inclusively.
        ''' </summary>
        Private _endDate As Date = Date.Now.Date

        Public Property FilterBusinesses As IEnumerable(Of Guid)
            Get
                Return _filterBusinesses
            End Get
            Set(ByVal value As IEnumerable(Of Guid))
                If Not Object.Equals(_filterBusinesses, value) Then
                    ' A Nothing value is stored as an empty Guid array, so the getter returns an
                    ' empty sequence rather than Nothing after any assignment.
                    _filterBusinesses = If(value, New Guid() {})
                    OnPropertyChanged(NameOf(FilterBusinesses))
                End If
            End Set
        End Property
        Private _filterBusinesses As IEnumerable(Of Guid)

        Public Property FilterDepartments As IEnumerable(Of Guid)
            Get
                Return _filterDepartments
            End Get
            Set(ByVal value As IEnumerable(Of Guid))
                If Not Object.Equals(_filterDepartments, value) Then
                    _filterDepartments = If(value, New Guid() {})
                    OnPropertyChanged(NameOf(FilterDepartments))
                End If
            End Set
        End Property
        Private _filterDepartments As IEnumerable(Of Guid)

        Public Property ShowBills As Boolean
            Get
                Return _showBills
            End Get
            Set(ByVal value As Boolean)
                If _showBills <> value Then
                    _showBills = value
                    OnPropertyChanged(NameOf(ShowBills))
                End If
            End Set
        End Property
        ''' <summary>
        ''' All five Show flags default to True, so the first load includes all five process types.
        ''' </summary>
        Private _showBills As Boolean = True

        Public Property ShowDeliveries As Boolean
            Get
                Return _showDeliveries
            End Get
            Set(ByVal value As Boolean)
                If _showDeliveries <> value Then
                    _showDeliveries = value
                    OnPropertyChanged(NameOf(ShowDeliveries))
                End If
            End Set
        End Property
        Private _showDeliveries As Boolean = True

        Public Property ShowDiscounts As Boolean
            Get
                Return _showDiscounts
            End Get
            Set(ByVal value As Boolean)
                If _showDiscounts <> value Then
                    _showDiscounts = value
                    OnPropertyChanged(NameOf(ShowDiscounts))
                End If
            End Set
        End Property
        Private _showDiscounts As Boolean = True

        Public Property ShowOrders As Boolean
            Get
                Return _showOrders
            End Get
            Set(ByVal value As Boolean)
                If _showOrders <> value Then
                    _showOrders = value
                    OnPropertyChanged(NameOf(ShowOrders))
                End If
            End Set
        End Property
        Private _showOrders As Boolean = True

        Public Property ShowOffers As Boolean
            Get
                Return _showOffers
            End Get
            Set(ByVal value As Boolean)
                If _showOffers <> value Then
                    _showOffers = value
                    OnPropertyChanged(NameOf(ShowOffers))
                End If
            End Set
        End Property
        Private _showOffers As Boolean = True

        ''' <summary>
        ''' Packages the date range and the allowed types as an expression that the repository can
        ''' translate or evaluate.
        ''' </summary>
        Private Class Query
            Implements IQuery(Of Process)

            Public Sub New(startDate As Date, endDate As Date, types As IEnumerable(Of HumanResourcesEnums.Vorgangstypen))
                _endDate = endDate
                _startDate = startDate
                ' A Nothing types argument becomes an empty array, so Contains is false for every
                ' process and the query matches nothing.
                _types = If(types, New HumanResourcesEnums.Vorgangstypen() {})
            End Sub
            Private _endDate As Date
            Private _startDate As Date
            Private _types As IEnumerable(Of HumanResourcesEnums.Vorgangstypen)

            Public Function AsExpression() As Expressions.Expression(Of Func(Of Process, Boolean)) Implements IQuery(Of Process).AsExpression
                ' Both date bounds are inclusive, and the lambda captures this instance's fields
                ' rather than copies of their values.
                Return Function(x) x.Day >= _startDate AndAlso x.Day <= _endDate AndAlso _types.Contains(x.Type)
            End Function
        End Class

        Public Async Function LoadProcessesAsync() As Task
            Try
                ' IsBusy is raised before the work starts, and the Finally block clears it on both
                ' success and failure.
                IsBusy = True
                ' GetProcesses runs on the thread pool, and after Await the assignment to
                ' Processes runs on the captured context, so PropertyChanged is raised there.
                Processes = Await Task.Run(AddressOf GetProcesses)
            Catch ex As Exception
                ' If no handler was injected, the exception is swallowed and Processes keeps its
                ' previous value.
                _exceptionHandler?.HandleException("Fehler beim Laden der Vorgänge", ex, NameOf(LoadProcessesAsync))
            Finally
                IsBusy = False
            End Try
        End Function

        ''' <summary>
        ''' Holt die Vorgänge abhängig von Anzeigeoptionen und Filterung.
        ''' </summary>
        Private Function GetProcesses() As IEnumerable(Of Process)
            ' Each enabled Show flag adds its matching Vorgangstypen value. With all five flags
            ' off the list stays empty and no processes match.
            Dim types As New List(Of HumanResourcesEnums.Vorgangstypen)
            If ShowBills Then types.Add(HumanResourcesEnums.Vorgangstypen.Rechnung)
            If ShowDeliveries Then types.Add(HumanResourcesEnums.Vorgangstypen.Lieferschein)
            If ShowDiscounts Then types.Add(HumanResourcesEnums.Vorgangstypen.Nachlass)
            If ShowOffers Then types.Add(HumanResourcesEnums.Vorgangstypen.Angebot)
            If ShowOrders Then types.Add(HumanResourcesEnums.Vorgangstypen.Auftragsbestätigung)

            ' Reads the backing fields directly. FilterBusinesses and FilterDepartments are passed
            ' as Nothing if their setters were never called.
            Dim query = New Query(_startDate, _endDate, types)
            ' Sorts by Day and then by CustomerName. ToList forces the query to run here on the
            ' background task instead of later, when the view enumerates the result.
            Return _repository.GetProcesses(_filterBusinesses, _filterDepartments, query).OrderBy(Function(x) x.Day).ThenBy(Function(x) x.CustomerName).ToList
        End Function

        Public Sub EditProcess()
            ' Returns without action when nothing is selected or no edit command was injected.
            If _selectedProcess Is Nothing Then Return
            If _editProcessCommand Is Nothing Then Return

            Try
                _editProcessCommand.EditProcess(_selectedProcess.ProcessUID)
            Catch ex As Exception
                _exceptionHandler?.HandleException("Fehler beim Bearbeiten des Vorgangs", ex, NameOf(EditProcess))
            End Try
        End Sub
        Private _editProcessCommand As IEditProcessCommand

    End Class

End Namespace
