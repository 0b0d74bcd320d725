' Holds the state behind a settlement screen: the batches of one year, the settlements of the
' selected batch, and the model results of the selected settlement, filtered by employment or by
' day. LoadDataAsync loads metadata and then the batches. Assigning Batches selects its first
' batch, and the SelectedBatch setter starts LoadBatchData, which loads settlements and model
' results on the thread pool and then recalculates the summaries. Selecting a settlement rebuilds
' its day data and results, and selecting a model fills the detail lists. Batch edits pass through
' OnBatchChanged, which marks the batch in the unit of work until SaveChangesAsync persists it.
' Background loads capture the selected batch and discard their result if the selection changed in
' the meantime.
Imports System.ComponentModel
Imports Models
Imports Models.Assignment
Imports Models.Common
Imports Models.Settlements
Imports Type = Models.Common.Type
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResources.Common
Imports HumanResourcesEnums
Imports ViewModels.Cashbook.Commands
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.Payroll
Imports ViewModels.Payroll.Commands
Imports ViewModels.Services
Imports ViewModels.Settlements.Commands
Imports ViewModels.Worktimes.Commands
Imports ExtensionMethods

Namespace Settlements
    Partial Public Class SettlementViewModel
        Inherits ViewModelBase

#Region "Felder"

        ''' <summary>
        ''' The only required dependency; the constructor throws when it is Nothing. Batch edits and
        ''' saving go through it.
        ''' </summary>
        Private _repository As ISettlementsUnitOfWork
        ''' <summary>
        ''' Optional. Every call uses ?. so when it is absent, caught exceptions are swallowed
        ''' without any report.
        ''' </summary>
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService

        Private _userEmploymentId As Guid
        ''' <summary>
        ''' Starts as an empty read-only collection, so the Companies getter never wraps Nothing
        ''' before LoadDataAsync runs.
        ''' </summary>
        Private _companies As ReadOnlyCollection(Of Company) = New ReadOnlyCollection(Of Company)(New Company() {})

        ''' <summary>
        ''' Built once in the constructor and never replaced.
        ''' </summary>
        Private _settlementStates As IList(Of NameValuePair(Of AbrechnungslaufStatuswerte))
        Private _batchTypes As IList(Of Type) = New Type() {}
        ''' <summary>
        ''' Defaults to the current year. Changing it through BatchesYear reloads the batches.
        ''' </summary>
        Private _batchesYear As Integer = Date.Now.Year

        Private _resultsSelection As ModelResultSelections = ModelResultSelections.SelectedEmployment
        Private _batches As ObservableCollection(Of Batch) = New ObservableCollection(Of Batch)()
        Private _selectedBatch As Batch
        ''' <summary>
        ''' A nesting counter. While it is above zero, the BatchTypeId setter ignores writes.
        ''' BatchTypes raises it around its notifications, so a bound selector that writes back a
        ''' value while the list is swapped cannot change the selected batch's type.
        ''' </summary>
        Public SuppressTypeChanged As Integer
        Private _settlements As ObservableCollection(Of Settlement) = New ObservableCollection(Of Settlement)()
        Private _selectedSettlement As Settlement

        ''' <summary>
        ''' Holds every model result of the currently loaded batch. SetModelResults filters this
        ''' list; it is never shown directly.
        ''' </summary>
        Private _allModelResults As List(Of ModelResult) = New List(Of ModelResult)()
        ''' <summary>
        ''' Stays Nothing until SetModelResults runs for the first time.
        ''' </summary>
        Private _modelResults As ObservableCollection(Of ModelResult)
        Private _selectedModel As ModelResult
        Private _modelAbsences As IEnumerable(Of AbsenceResult)
        Private _modelBookings As IEnumerable(Of BookingResult)
        Private _modelCompensations As IEnumerable(Of CompensationResult)
        Private _modelPerformances As IEnumerable(Of PerformanceResult)
        Private _modelSettlementSources As IEnumerable(Of SettlementSourceResult)
        Private _modelWageElements As IEnumerable(Of WageElementResult)
        Private _modelWorktimes As IEnumerable(Of WorktimeResult)

        Private _employmentData As IEnumerable(Of EmploymentDayData)
        Private _selectedDayData As EmploymentDayData

        Private _employmentSummary As EmploymentSummary
        Private _modelResultSummary As IEnumerable(Of ModelResultSummary)

        Private _exportData As IList(Of ExportData)
        Private _editTypesCommand As IEditTypesCommand

        Private _isRecalculating As Boolean
        Private _userEmployeeShortname As String

        Private _getEmploymentsCommand As ISelectEmploymentsCommand
        Private _editWorktimeCommand As IEditWorktimeCommand
        Private _worktimeStateCommand As IWorktimeStateCommand
        Private _showWorktimeSalesCommand As IShowWorktimeSalesCommand
        Private _showEmploymentAccountCommand As IOpenEmploymentAccountCommand
        Private _getCalculationDataCommand As IGetEmploymentsCommand
        Private _showSettlementReportCommand As IShowSettlementReportsCommand
        Private _getObjectNameCommand As IGetObjectNameCommand

        ''' <summary>
        ''' Never Nothing after construction; a Nothing argument becomes an empty array.
        ''' </summary>
        Private _filteredCompanies As IEnumerable(Of Guid)

        ''' <summary>
        ''' Counts LoadBatchData calls still running. CanAddSettlement is re-notified on each change
        ''' of this counter.
        ''' </summary>
        Private _loadingBatches As Integer = 0
        Private _isSaving As Boolean
        ''' <summary>
        ''' Both sets are cleared only after a successful SaveChangesAsync.
        ''' </summary>
        Private _settlementsWithNewBookings As HashSet(Of Guid) = New HashSet(Of Guid)()
        Private _createdBookingsSinceLastSave As HashSet(Of Guid) = New HashSet(Of Guid)()

#End Region

        Public Sub New(repository As ISettlementsUnitOfWork, userEmploymentId As Guid, filteredCompanies As IEnumerable(Of Guid),
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing,
                       Optional enumNamesConverter As IEnumNamesService = Nothing,
                       Optional getObjectNameCommand As IGetObjectNameCommand = Nothing,
                       Optional getEmploymentsCommand As ISelectEmploymentsCommand = Nothing,
                       Optional getCalculationDataCommand As IGetEmploymentsCommand = Nothing,
                       Optional showSettlementReportCommand As IShowSettlementReportsCommand = Nothing,
                       Optional editWorktimeCommand As IEditWorktimeCommand = Nothing,
                       Optional showWorktimeSalesCommand As IShowWorktimeSalesCommand = Nothing,
                       Optional worktimeStateCommand As IWorktimeStateCommand = Nothing,
                       Optional editTypesCommand As IEditTypesCommand = Nothing,
                       Optional showEmploymentAccountCommand As Cashbook.Commands.IOpenEmploymentAccountCommand = Nothing)

            ' The repository is the only argument that is checked. All the command and service
            ' parameters may be Nothing.
            If repository Is Nothing Then
                Throw New ArgumentNullException(NameOf(repository))
            End If

            _repository = repository
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _userEmploymentId = userEmploymentId
            _getObjectNameCommand = getObjectNameCommand
            _getEmploymentsCommand = getEmploymentsCommand
            _getCalculationDataCommand = getCalculationDataCommand
            _showSettlementReportCommand = showSettlementReportCommand
            _editWorktimeCommand = editWorktimeCommand
            _showWorktimeSalesCommand = showWorktimeSalesCommand
            _worktimeStateCommand = worktimeStateCommand
            _editTypesCommand = editTypesCommand
            _showEmploymentAccountCommand = showEmploymentAccountCommand
            ' Normalises a Nothing filter to an empty array, so later enumeration does not need a
            ' null check.
            _filteredCompanies = If(filteredCompanies, New Guid() {})

            ' When no enumNamesConverter is passed, the name function yields Nothing for every
            ' state.
            _settlementStates = NameValuePair(Of AbrechnungslaufStatuswerte).CreateList(Function(x) enumNamesConverter?.GetName(x), Function(x) CInt(x.Value))
        End Sub

#Region "Companies"

        Public Property Companies As ReadOnlyCollection(Of Company)
            Get
                ' Each read returns a fresh wrapper around the stored collection, so callers never
                ' receive the backing instance itself.
                Return New ReadOnlyCollection(Of Company)(_companies)
            End Get
            Private Set(value As ReadOnlyCollection(Of Company))
                ' ReadOnlyCollection does not override Equals, so this compares references. Any
                ' newly loaded collection counts as a change.
                If Not Equals(_companies, value) Then
                    _companies = value
                    OnPropertyChanged()
                    ' CanCreateBatch is re-raised because whether a batch can be created depends
                    ' on the available companies.
                    OnPropertyChanged(NameOf(CanCreateBatch))
                End If
            End Set
        End Property

        Public ReadOnly Property BatchStates As IList(Of NameValuePair(Of AbrechnungslaufStatuswerte))
            Get
                Return _settlementStates
            End Get
        End Property

        Public Property BatchTypes As IList(Of Type)
            Get
                Return _batchTypes
            End Get
            Set(value As IList(Of Type))
                If Not Equals(_batchTypes, value) Then
                    ' The counter is raised before the list changes and lowered after both
                    ' notifications, so writes to BatchTypeId made during these notifications are
                    ' ignored.
                    SuppressTypeChanged += 1
                    _batchTypes = value
                    OnPropertyChanged()
                    ' Makes bindings re-read the selected batch's type id after the type list was
                    ' replaced.
                    OnPropertyChanged(NameOf(BatchTypeId))
                    SuppressTypeChanged -= 1
                End If
            End Set
        End Property

        Public Property BatchesYear As Integer
            Get
                Return _batchesYear
            End Get
            Set(value As Integer)
                If _batchesYear <> value Then
                    _batchesYear = value
                    OnPropertyChanged()
                    ' Reloads only for years from which a date can be built (1 to 9999). A year of
                    ' 0 or 10000 is still stored and notified, but triggers no load.
                    If CanCreateDateFromYear(value) Then
                        OnBatchesFilterChanged()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Constructing January 1 of the year throws outside the range Date supports. The exception
        ''' is turned into False.
        ''' </summary>
        Private Function CanCreateDateFromYear(year As Integer) As Boolean
            Try
                Dim d As New Date(year, 1, 1)
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

#End Region

        Public Property ResultsSelection As ModelResultSelections
            Get
                Return _resultsSelection
            End Get
            Set(value As ModelResultSelections)
                If _resultsSelection <> value Then
                    _resultsSelection = value
                    OnPropertyChanged()
                    ' Re-filters ModelResults at once under the new mode.
                    SetModelResults()
                End If
            End Set
        End Property

        Public Property Batches As ObservableCollection(Of Batch)
            Get
                Return _batches
            End Get
            Set(value As ObservableCollection(Of Batch))
                If Not Equals(_batches, value) Then
                    ' Remembers the selection so it can tell whether a bound view already changed
                    ' SelectedBatch while the notification below was handled.
                    Dim selected As Batch = _selectedBatch
                    _batches = value
                    OnPropertyChanged()
                    ' If nothing changed the selection, the first batch of the new list is
                    ' selected (or Nothing for an empty or Nothing list). That selection starts
                    ' LoadBatchData through the SelectedBatch setter.
                    If Equals(selected, _selectedBatch) Then
                        SelectedBatch = If(value IsNot Nothing, value.FirstOrDefault(), Nothing)
                    End If
                End If
            End Set
        End Property

        Public Property SelectedBatch As Batch
            Get
                Return _selectedBatch
            End Get
            Set(value As Batch)
                ' Selecting the same batch again does nothing, so it does not reload. A different
                ' batch raises every batch-derived property and then starts loading its
                ' settlements.
                If Not Equals(_selectedBatch, value) Then
                    _selectedBatch = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(BatchCompany))
                    OnPropertyChanged(NameOf(BatchExportDate))
                    OnPropertyChanged(NameOf(BatchCreatedAt))
                    OnPropertyChanged(NameOf(BatchCreatorName))
                    OnPropertyChanged(NameOf(BatchDescription))
                    OnPropertyChanged(NameOf(BatchIntervalEnd))
                    OnPropertyChanged(NameOf(BatchIntervalStart))
                    OnPropertyChanged(NameOf(BatchName))
                    OnPropertyChanged(NameOf(BatchState))
                    OnPropertyChanged(NameOf(BatchTypeId))
                    OnPropertyChanged(NameOf(IsBatchSelected))
                    OnPropertyChanged(NameOf(CanAddSettlement))
                    OnPropertyChanged(NameOf(CanRecalculateSettlement))
                    LoadBatchData()
                End If
            End Set
        End Property

        Public Property BatchCompany As Guid
            Get
                Return If(_selectedBatch?.CompanyId, Guid.Empty)
            End Get
            Set(value As Guid)
                ' Guid.Empty and an unchanged id are ignored. The company's name, client number
                ' and tax consultant number are copied onto the batch. If the id matches no loaded
                ' company, those three become Nothing while the id is still stored.
                If _selectedBatch IsNot Nothing AndAlso _selectedBatch.CompanyId <> value AndAlso value <> Guid.Empty Then
                    _selectedBatch.CompanyId = value
                    Dim company As Company = _companies?.FirstOrDefault(Function(x) x.CompanyUID = value)
                    _selectedBatch.CompanyName = company?.Name
                    _selectedBatch.CompanyClientNumber = company?.ClientNumber
                    _selectedBatch.CompanyTaxConsultantNumber = company?.TaxConsultantNumber
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public Property BatchExportDate As Date?
            Get
                ' Nothing when the year or month is missing or the month is above 12. Otherwise
                ' the date is the first of the stored month; for example, ExportMonth 2 gives
                ' February 1 of ExportYear.
                If _selectedBatch?.ExportYear Is Nothing OrElse _selectedBatch?.ExportMonth Is Nothing OrElse _selectedBatch?.ExportMonth > 12 Then Return Nothing
                Return New Date(CInt(_selectedBatch?.ExportYear), CInt(_selectedBatch?.ExportMonth), 1)
            End Get
            Set(value As Date?)
                ' Compares against the derived first-of-month value, so another day in the same
                ' month is not a change.
                If _selectedBatch IsNot Nothing AndAlso Not BatchExportDate.Equals(value) Then
                    Dim start As Date? = BatchExportDate
                    ' Choosing a month also resets the interval to cover the whole month, using
                    ' DaysInMonth for the last day; February of a leap year gives the 1st to the
                    ' 29th. Clearing the value leaves the interval untouched.
                    If value IsNot Nothing Then
                        Dim firstOfMonth As New Date(value.Value.Year, value.Value.Month, 1)
                        Dim lastOfMonth As New Date(firstOfMonth.Year, firstOfMonth.Month, Date.DaysInMonth(firstOfMonth.Year, firstOfMonth.Month))
                        ' These assignments go through the interval setters, so each one calls
                        ' OnBatchChanged under its own property name.
                        BatchIntervalStart = firstOfMonth
                        BatchIntervalEnd = lastOfMonth
                    End If
                    ' CType(Nothing, Integer?) types the If as Integer?. Without it, VB would
                    ' infer Integer and store 0 instead of clearing the value.
                    _selectedBatch.ExportYear = If(value Is Nothing, CType(Nothing, Integer?), value.Value.Year)
                    _selectedBatch.ExportMonth = If(value Is Nothing, CType(Nothing, Integer?), value.Value.Month)
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property BatchCreatedAt As Date
            Get
                ' With no batch this falls back to the current time, so consecutive reads differ.
                Return If(_selectedBatch?.CreatedAt, Date.Now)
            End Get
        End Property

        Public ReadOnly Property BatchCreatorName As String
            Get
                Return _selectedBatch?.CreatorShortname
            End Get
        End Property

        Public Property BatchDescription As String
            Get
                Return _selectedBatch?.Description
            End Get
            Set(value As String)
                If _selectedBatch IsNot Nothing AndAlso Not String.Equals(_selectedBatch.Description, value) Then
                    _selectedBatch.Description = value
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public Property BatchIntervalEnd As Date
            Get
                ' Like BatchIntervalStart, this shows the current time when no batch is selected.
                Return If(_selectedBatch?.IntervalEnd, Date.Now)
            End Get
            Set(value As Date)
                ' Only the date part is compared and stored, so a change that differs only in time
                ' of day is ignored.
                If _selectedBatch IsNot Nothing AndAlso _selectedBatch.IntervalEnd <> value.Date Then
                    _selectedBatch.IntervalEnd = value.Date
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public Property BatchIntervalStart As Date
            Get
                Return If(_selectedBatch?.IntervalStart, Date.Now)
            End Get
            Set(value As Date)
                ' The time of day is dropped, the same as in BatchIntervalEnd.
                If _selectedBatch IsNot Nothing AndAlso _selectedBatch.IntervalStart <> value.Date Then
                    _selectedBatch.IntervalStart = value.Date
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public Property BatchName As String
            Get
                Return _selectedBatch?.Name
            End Get
            Set(value As String)
                If _selectedBatch IsNot Nothing AndAlso Not String.Equals(_selectedBatch.Name, value) Then
                    _selectedBatch.Name = value
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public Property BatchState As AbrechnungslaufStatuswerte
            Get
                ' With no batch selected, this returns the enum's default value.
                Return If(_selectedBatch?.State, CType(Nothing, AbrechnungslaufStatuswerte))
            End Get
            Set(value As AbrechnungslaufStatuswerte)
                If _selectedBatch IsNot Nothing AndAlso _selectedBatch.State <> value Then
                    _selectedBatch.State = value
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public Property BatchTypeId As Guid
            Get
                Dim id As Guid? = _selectedBatch?.TypeId
                ' A batch without a type and no batch at all both read as Guid.Empty.
                Return If(id.HasValue, id.Value, Guid.Empty)
            End Get
            Set(value As Guid)
                ' The incoming Guid is converted with GetNullableGuid before the comparison. The
                ' write is dropped while SuppressTypeChanged is above zero or when no batch is
                ' selected.
                Dim typeId As Guid? = GetNullableGuid(value)
                If SuppressTypeChanged = 0 AndAlso _selectedBatch IsNot Nothing AndAlso Me.IsDifferent(_selectedBatch.TypeId, typeId) Then
                    _selectedBatch.TypeId = typeId
                    OnBatchChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property IsBatchSelected As Boolean
            Get
                Return _selectedBatch IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling setter's name, so BatchName's setter raises
        ''' BatchName. The batch is marked as changed in the unit of work, HasChanges is set, and
        ''' the export and save availability are re-notified. Nothing happens when no batch is
        ''' selected.
        ''' </summary>
        Private Sub OnBatchChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
            If _selectedBatch IsNot Nothing Then
                _repository.Batches.MarkAsChanged(_selectedBatch)
                HasChanges = True
                OnPropertyChanged(propertyName)
                OnPropertyChanged(NameOf(CanExportData))
                OnPropertyChanged(NameOf(CanSaveChanges))
            End If
        End Sub

        Public Property Settlements As ObservableCollection(Of Settlement)
            Get
                Return _settlements
            End Get
            Set(value As ObservableCollection(Of Settlement))
                If Not Equals(_settlements, value) Then
                    ' Follows the same pattern as Batches: if no bound view changed the selection
                    ' during the notification, the first settlement is selected.
                    Dim selected = _selectedSettlement
                    _settlements = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(CanRecalculateAllSettlements))
                    If Equals(_selectedSettlement, selected) Then
                        SelectedSettlement = If(value IsNot Nothing, value.FirstOrDefault(), Nothing)
                    End If
                    ' Raised after the selection has settled, since export availability depends on
                    ' the new list.
                    OnPropertyChanged(NameOf(CanExportData))
                End If
            End Set
        End Property

        Public Property SelectedSettlement As Settlement
            Get
                Return _selectedSettlement
            End Get
            Set(value As Settlement)
                If Not Equals(_selectedSettlement, value) Then
                    _selectedSettlement = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(SelectedEmploymentName))
                    ' Runs before SetModelResults, which reads _selectedDayData in SelectedDay
                    ' mode.
                    SetEmploymentDayData()
                    SetModelResults()
                    OnPropertyChanged(NameOf(CanDeleteSettlement))
                    OnPropertyChanged(NameOf(CanRecalculateSettlement))
                    OnPropertyChanged(NameOf(CanShowEmploymentAccount))
                End If
            End Set
        End Property

        Public ReadOnly Property SelectedEmploymentName As String
            Get
                ' With no settlement selected this yields just ", ".
                Return $"{_selectedSettlement?.EmployeeLastName}, {_selectedSettlement?.EmployeeFirstName}"
            End Get
        End Property

        Public Property ModelResults As ObservableCollection(Of ModelResult)
            Get
                Return _modelResults
            End Get
            Private Set(value As ObservableCollection(Of ModelResult))
                If Not Equals(_modelResults, value) Then
                    ' The selected model is cleared first, so SetResultData runs with Nothing and
                    ' the detail lists reset before the new result list is published.
                    SelectedModel = Nothing
                    _modelResults = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Property SelectedModel As ModelResult
            Get
                Return _selectedModel
            End Get
            Set(value As ModelResult)
                If Not Equals(_selectedModel, value) Then
                    _selectedModel = value
                    ' The detail lists are refreshed before SelectedModel is notified, so handlers
                    ' of that notification see the matching details.
                    SetResultData(value)
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property ResultAbsences As IEnumerable(Of AbsenceResult)
            Get
                Return _modelAbsences
            End Get
        End Property

        Public ReadOnly Property ResultBookings As IEnumerable(Of BookingResult)
            Get
                Return _modelBookings
            End Get
        End Property

        Public ReadOnly Property ResultCompensations As IEnumerable(Of CompensationResult)
            Get
                Return _modelCompensations
            End Get
        End Property

        Public ReadOnly Property ResultPerformances As IEnumerable(Of PerformanceResult)
            Get
                Return _modelPerformances
            End Get
        End Property

        Public ReadOnly Property ResultSettlementSources As IEnumerable(Of SettlementSourceResult)
            Get
                Return _modelSettlementSources
            End Get
        End Property

        Public ReadOnly Property ResultWageElements As IEnumerable(Of WageElementResult)
            Get
                Return _modelWageElements
            End Get
        End Property

        Public ReadOnly Property ResultWorktimes As IEnumerable(Of WorktimeResult)
            Get
                Return _modelWorktimes
            End Get
        End Property

        Public ReadOnly Property EmploymentDayData As IEnumerable(Of EmploymentDayData)
            Get
                Return _employmentData
            End Get
        End Property

        Public Property SelectedDayData As EmploymentDayData
            Get
                Return _selectedDayData
            End Get
            Set(value As EmploymentDayData)
                If Not Equals(_selectedDayData, value) Then
                    _selectedDayData = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(CanEditWorktime))
                    OnPropertyChanged(NameOf(CanShowWorktimeSales))
                    OnPropertyChanged(NameOf(CanSetWorktimeState))
                    ' A day change re-filters the model results only in SelectedDay mode. In
                    ' SelectedEmployment mode the list stays as it is.
                    If _resultsSelection = ModelResultSelections.SelectedDay Then
                        SetModelResults()
                    End If
                End If
            End Set
        End Property

        Private Sub SetModelResults()
            ' Without a batch, a settlement or any loaded results, an empty list is published.
            ' Each call creates a new collection, and the ModelResults setter compares references,
            ' so this always replaces the list and clears SelectedModel.
            If _selectedBatch Is Nothing OrElse _selectedSettlement Is Nothing OrElse _allModelResults Is Nothing OrElse _allModelResults.Count = 0 Then
                ModelResults = New ObservableCollection(Of ModelResult)()
                Return
            End If
            ' Starts empty, so SelectedDay mode with no selected day publishes an empty list.
            Dim result As IEnumerable(Of ModelResult) = New ModelResult() {}
            Select Case _resultsSelection
                Case ModelResultSelections.SelectedDay
                    If _selectedDayData IsNot Nothing Then
                        ' Keeps the results of the batch and employment that used at least one
                        ' absence, booking, compensation, worktime or performance on the selected
                        ' day. One matching booking is enough to include a result. The list is
                        ' sorted by ModelSortId and then by ModelName.
                        result = _allModelResults.Where(
                            Function(x) x.BatchId = _selectedBatch.Id AndAlso
                                        x.EmploymentId = _selectedSettlement.EmploymentId AndAlso
                                        (x.UsedAbsences.Any(Function(abs) abs.AbsenceDay = _selectedDayData.Day) OrElse
                                         x.UsedBookings.Any(Function(book) book.Day = _selectedDayData.Day) OrElse
                                         x.UsedCompensations.Any(Function(comp) comp.Day = _selectedDayData.Day) OrElse
                                         x.UsedWorktimes.Any(Function(wt) wt.Day = _selectedDayData.Day) OrElse
                                         x.UsedPerformances.Any(Function(perf) perf.Day = _selectedDayData.Day))
                        ).OrderBy(Function(x) x.ModelSortId).ThenBy(Function(x) x.ModelName)
                    End If
                Case ModelResultSelections.SelectedEmployment
                    ' Keeps every result of the batch for the selected settlement's employment, in
                    ' the same order.
                    result = _allModelResults.Where(
                        Function(x) x.BatchId = _selectedBatch.Id AndAlso
                                    x.EmploymentId = _selectedSettlement.EmploymentId
                    ).OrderBy(Function(x) x.ModelSortId).ThenBy(Function(x) x.ModelName)
            End Select
            ' The LINQ query is deferred, so it is evaluated here against the current
            ' _selectedDayData and _allModelResults.
            ModelResults = New ObservableCollection(Of ModelResult)(result)
        End Sub

#Region "Loading and saving"

        ''' <summary>
        ''' Loads the user's shortname, the companies, the batch types and the batches of the year.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task
            Try
                BusyOperations += 1
                ' The metadata tuple is fetched on the thread pool. After the Await, its items are
                ' assigned on the calling context: shortname, then companies, then types.
                Dim meta = Await Task.Run(Function() GetMetadata())
                _userEmployeeShortname = meta.Item1
                Companies = meta.Item2
                BatchTypes = meta.Item3
                ' Batches are loaded only after the types are set. An exception from this load is
                ' caught by the handler below.
                Await LoadBatchesAsync()
            Catch ex As Exception
                ' Without an exception handler, the error is swallowed and the view model keeps
                ' whatever was already assigned.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadDataAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Async Sub is started without being awaited by the BatchesYear setter. A caller cannot
        ''' observe its exceptions, so it catches them itself.
        ''' </summary>
        Private Async Sub OnBatchesFilterChanged()
            Try
                Await LoadBatchesAsync()
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(OnBatchesFilterChanged))
            End Try
        End Sub

        ''' <summary>
        ''' This method has no Catch; its callers handle failures. Assigning Batches selects the
        ''' first batch and so starts LoadBatchData.
        ''' </summary>
        Private Async Function LoadBatchesAsync() As Task
            BusyOperations += 1
            Try
                Batches = Await Task.Run(Function() GetBatches())
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Loads the settlements and model results of the selected batch and their summaries. A
        ''' result that arrives after another batch was selected is dropped.
        ''' </summary>
        Private Async Sub LoadBatchData()
            ' Captures the batch at the start, so the check after the Await can recognise a later
            ' selection.
            Dim batch = _selectedBatch
            _loadingBatches += 1
            ' Notified before loading starts, because CanAddSettlement is re-evaluated while
            ' _loadingBatches is above zero.
            OnPropertyChanged(NameOf(CanAddSettlement))
            Try
                BusyOperations += 1
                Dim data As Tuple(Of List(Of ModelResult), ObservableCollection(Of Settlement)) = Nothing
                ' With no batch selected, nothing is fetched. The empty fallbacks below then clear
                ' the settlements and results.
                If batch IsNot Nothing Then data = Await Task.Run(Function() GetSettlements(batch))
                ' If another batch was selected while loading, this result is dropped. The Finally
                ' block still decrements both counters.
                If Not Equals(batch, _selectedBatch) Then Return
                ' Set before Settlements, because that assignment can change SelectedSettlement,
                ' whose SetModelResults must filter the new batch's results.
                _allModelResults = If(data?.Item1, New List(Of ModelResult)())
                Settlements = If(data?.Item2, New ObservableCollection(Of Settlement)())
                ' Summaries are rebuilt only after the settlements and results of this batch are
                ' in place.
                Await RecalculateSummaries()
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadBatchData))
            Finally
                BusyOperations -= 1
                _loadingBatches -= 1
                OnPropertyChanged(NameOf(CanAddSettlement))
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds EmploymentSummary and ModelResultsSummary from the selected batch's settlements
        ''' and results, unless another batch was selected meanwhile.
        ''' </summary>
        Private Async Function RecalculateSummaries() As Task
            Dim batch = _selectedBatch
            ' ToList snapshots both lists, so GetSummary on the thread pool works on copies that
            ' UI changes to the collections cannot alter.
            Dim settlements As IList(Of Settlement) = _settlements?.ToList()
            Dim results = _allModelResults?.ToList()
            Dim summary = Await Task.Run(Function() GetSummary(batch, settlements, results))
            ' Drops a summary computed for a batch that is no longer selected.
            If Not Equals(batch, _selectedBatch) Then Return
            EmploymentSummary = summary.Item1
            ModelResultsSummary = summary.Item2
        End Function

        Private Function GetSurchargeGroups() As Dictionary(Of Guid, SurchargeGroup)
            ' Keyed by Id. ToDictionary throws ArgumentException if two current groups share an
            ' Id.
            Return _repository.SurchargeGroups.GetCurrentGroups().ToDictionary(Function(x) x.Id)
        End Function

        ''' <summary>
        ''' Saves every change of the unit of work; bookings made since then count as stored.
        ''' </summary>
        Public Async Function SaveChangesAsync() As Task
            ' Returns quietly when saving is not allowed, without raising an error.
            If Not CanSaveChanges Then Return
            Try
                IsSaving = True
                ' SaveChanges runs on the thread pool while IsSaving is True.
                Await Task.Run(Sub() _repository.SaveChanges())
                ' The booking sets and HasChanges are reset only after a successful save. After a
                ' failure they keep their state, so the changes can be saved again.
                _createdBookingsSinceLastSave.Clear()
                _settlementsWithNewBookings.Clear()
                HasChanges = False
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, NameOf(SaveChangesAsync))
            Finally
                ' IsSaving is reset whether or not the save succeeded.
                IsSaving = False
            End Try
        End Function

#End Region

    End Class
End Namespace
