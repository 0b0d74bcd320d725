' Builds export rows, answers whether each settlement screen action is allowed, runs those
' actions, and loads and updates the batches, settlements and model results behind the screen. The
' Can* properties combine null checks on the injected commands and current selections with the
' busy flags _isRecalculating and _isSaving (and _loadingBatches for adding settlements).
' OnRecalculationStateChanged and the IsSaving setter change those flags and re-raise the
' dependent Can* properties so bound controls refresh. Changes go both to _repository, which holds
' them until a save, and to the bound in-memory collections. HasChanges is raised after each
' change so CanSaveChanges can turn on.
Imports System.Collections.ObjectModel
Imports ExportExtensions
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models
Imports Models.Assignment
Imports Models.Cashbook
Imports Models.Common
Imports Models.Settlements
Imports NodaTime
Imports NodaTime.Extensions
Imports ViewModels.Cashbook
Imports ViewModels.Cashbook.Commands
Imports ViewModels.Services
Imports ViewModels.Settlements.Calculation
Imports ViewModels.Settlements.Commands
Imports ViewModels.Worktimes
Imports ViewModels.Worktimes.Commands

Namespace Settlements

    Partial Public Class SettlementViewModel
        Inherits ViewModelBase

#Region "Fields"

#Region "Commands"

#End Region

#End Region

#Region "Methods"


        ''' <summary>
        ''' Joins each model result to the settlement of the same employment and returns one
        ''' selectable row per match. A null or empty input gives an empty array.
        ''' </summary>
        Private Function GetExportData(settlements As IList(Of Settlement), results As IList(Of ModelResult), exportModels As IEnumerable(Of Guid)) As IList(Of ExportData)
            If settlements Is Nothing OrElse settlements.Count = 0 OrElse results Is Nothing OrElse results.Count = 0 Then
                Return New ExportData() {}
            End If

            ' Settlements are grouped by EmploymentId, and the first settlement of each
            ' employment supplies the employee data.
            Dim settlementLookup = settlements.GroupBy(Function(x) x.EmploymentId).ToDictionary(Function(g) g.Key, Function(g) g.First())
            Dim exportList As New List(Of ExportData)

            ' Reused as the out target of TryGetValue on every pass, so it holds only the latest
            ' lookup.
            Dim settlement As Settlement = Nothing

            For i = 0 To results.Count - 1

                Dim current = results(i)

                ' Keeps only results whose model is in exportModels and whose wage type key is not
                ' zero. For example, a result of an exported model with key 0 produces no row.
                If exportModels.Contains(current.ModelId) AndAlso current.ModelWageTypeKey <> 0 Then
                    ' A result whose employment has no settlement in the list is dropped.
                    If settlementLookup.TryGetValue(current.EmploymentId, settlement) Then
                        ' Amounts and factors come from the result; names, business, department
                        ' and staff ids come from the settlement. Rows start selected.
                        Dim exportItem As New ExportData With {
                            .Amount = current.Value,
                            .BusinessName = settlement.BusinessName,
                            .DepartmentName = settlement.DepartmentName,
                            .EmploymentCategory = settlement.EmployeeCategory,
                            .EmploymentGroupName = settlement.EmploymentGroupName,
                            .EmploymentId = current.EmploymentId,
                            .Factor = current.Factor,
                            .FactoredValue = current.FactoredValue,
                            .FirstName = settlement.EmployeeFirstName,
                            .IsSelected = True,
                            .LastName = settlement.EmployeeLastName,
                            .ModelName = current.ModelName,
                            .ModelResultId = current.ResultId,
                            .StaffId = settlement.EmployeeId,
                            .EmployeeExternalId = settlement.EmployeeExternalId,
                            .WageKey = current.ModelWageTypeKey,
                            .WageName = current.ModelWageTypeName
                        }

                        exportList.Add(exportItem)
                    End If
                End If
            Next

            ' Sorts by staff id, then last name, first name and wage key. Two rows for the same
            ' staff id with wage keys 200 and 100 therefore come out as 100, then 200.
            Return exportList.OrderBy(Function(x) x.StaffId).ThenBy(Function(x) x.LastName).ThenBy(Function(x) x.FirstName).ThenBy(Function(x) x.WageKey).ToList()
        End Function

        ''' <summary>
        ''' Marks every export row as selected. It does nothing before export data exists.
        ''' </summary>
        Public Sub SelectAllExportData()
            If _exportData IsNot Nothing Then
                For Each item In _exportData
                    item.IsSelected = True
                Next
            End If
        End Sub

        ''' <summary>
        ''' Clears the selection on every export row. It does nothing before export data exists.
        ''' </summary>
        Public Sub UnselectAllExportData()
            If _exportData IsNot Nothing Then
                For Each item In _exportData
                    item.IsSelected = False
                Next
            End If
        End Sub

        Public ReadOnly Property CanAddSettlement As Boolean
            Get
                ' Adding needs a selected batch and the employment lookup command. It is refused
                ' while recalculating or saving, or while the _loadingBatches counter is above
                ' zero.
                Return _selectedBatch IsNot Nothing AndAlso _getEmploymentsCommand IsNot Nothing AndAlso
                       Not _isRecalculating AndAlso _loadingBatches = 0 AndAlso _
                       Not _isSaving
            End Get
        End Property

        Public ReadOnly Property CanCreateBatch As Boolean
            Get
                ' A batch can only be created when at least one company is available, because
                ' CreateBatch takes the first one.
                Return _companies IsNot Nothing AndAlso _companies.Count > 0 AndAlso Not _isRecalculating AndAlso _
                       Not _isSaving
            End Get
        End Property

        Public ReadOnly Property CanDeleteSettlement As Boolean
            Get
                ' Deleting a settlement is blocked during recalculation and saving.
                Return _selectedSettlement IsNot Nothing AndAlso
                       Not _isRecalculating AndAlso
                       Not _isSaving
            End Get
        End Property

        Public ReadOnly Property CanEditWorktime As Boolean
            Get
                ' A local copy is used so every check reads the same selected row.
                Dim data = _selectedDayData
                ' Only day rows backed by a stored worktime (TimeId set) can be edited.
                Return data IsNot Nothing AndAlso data.TimeId.HasValue AndAlso _editWorktimeCommand IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanRecalculateAllSettlements As Boolean
            Get
                ' Needs a selected batch with at least one loaded settlement.
                Return _selectedBatch IsNot Nothing AndAlso _settlements IsNot Nothing AndAlso _settlements.Count > 0 AndAlso
                       Not _isRecalculating AndAlso _
                       Not _isSaving
            End Get
        End Property

        Public ReadOnly Property CanRecalculateSettlement As Boolean
            Get
                ' Recalculating one settlement also needs the calculation-data command and a
                ' selected batch.
                Return _selectedSettlement IsNot Nothing AndAlso _getCalculationDataCommand IsNot Nothing AndAlso
                       _selectedBatch IsNot Nothing AndAlso
                       Not _isRecalculating AndAlso
                       Not _isSaving
            End Get
        End Property

        Public ReadOnly Property CanSetWorktimeState As Boolean
            Get
                Dim data = _selectedDayData
                ' Like editing, this needs a day row with a TimeId.
                Return _worktimeStateCommand IsNot Nothing AndAlso data IsNot Nothing AndAlso data.TimeId.HasValue
            End Get
        End Property

        Public ReadOnly Property CanShowWorktimeSales As Boolean
            Get
                Dim data = _selectedDayData
                Return _showWorktimeSalesCommand IsNot Nothing AndAlso data IsNot Nothing AndAlso data.TimeId.HasValue
            End Get
        End Property

        Public ReadOnly Property CanShowEmploymentAccount() As Boolean
            Get
                ' The account shown is the selected settlement's employment.
                Return _showEmploymentAccountCommand IsNot Nothing AndAlso _selectedSettlement IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Does nothing unless CanCreateBatch holds. The new batch covers the whole previous
        ''' calendar month for the first company in _companies.
        ''' </summary>
        Public Sub CreateBatch()
            If Me.CanCreateBatch Then
                Dim company = _companies.First()

                ' Going back one month from the first of the current month handles the year
                ' change. In January, this gives December 1 of the previous year.
                Dim previousMonth = (New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1)).AddMonths(-1)

                ' IntervalEnd uses DaysInMonth, so for a December start it is day 31. The name
                ' becomes the company shortname followed by "12/" and that year.
                Dim newBatch As New Batch() With {
                    .CompanyId = company.CompanyUID,
                    .CompanyClientNumber = company.ClientNumber,
                    .CompanyName = company.Name,
                    .CompanyTaxConsultantNumber = company.TaxConsultantNumber,
                    .CreatedAt = DateTime.Now,
                    .CreatorId = _userEmploymentId,
                    .CreatorShortname = _userEmployeeShortname,
                    .Id = Guid.NewGuid(),
                    .IntervalEnd = New DateTime(previousMonth.Year, previousMonth.Month, DateTime.DaysInMonth(previousMonth.Year, previousMonth.Month)),
                    .IntervalStart = previousMonth,
                    .Name = $"{company.Shortname} {previousMonth.Month}/{previousMonth.Year}",
                    .State = AbrechnungslaufStatuswerte.Berechnen
                    }

                ' The batch is registered with the repository so a save stores it, and added to
                ' the bound list so it appears at once.
                _repository.Batches.Add(newBatch)
                _batches.Add(newBatch)
                Me.HasChanges = True
                Me.OnPropertyChanged(NameOf(Me.CanSaveChanges))

                ' Selected last, so that selection-change handling sees the batch already in both
                ' collections.
                Me.SelectedBatch = newBatch
            End If
        End Sub

        ''' <summary>
        ''' Deletes the selected batch and every model result currently held in _allModelResults
        ''' from the repository, then clears that cache.
        ''' </summary>
        Public Sub DeleteSelectedBatch()
            Dim batch = _selectedBatch
            _repository.Batches.Delete(batch)
            Me.HasChanges = True
            Me.OnPropertyChanged(NameOf(Me.CanSaveChanges))

            For Each result In _allModelResults
                _repository.ModelResults.Delete(result)
            Next

            _allModelResults.Clear()

            _batches.Remove(batch)

            ' After removal, the first remaining batch is selected, or Nothing when none are left.
            If Object.Equals(_selectedBatch, batch) Then
                Me.SelectedBatch = _batches.FirstOrDefault()
            End If
        End Sub

        Public Sub EditWorktime()
            If CanEditWorktime Then
                ' The editor is opened with the current user's employment id and the selected
                ' day's worktime id.
                _editWorktimeCommand.EditWorktime(_userEmploymentId, _selectedDayData.TimeId.Value)
            End If
        End Sub

        Public Sub ShowWorktimeSales()
            If CanShowWorktimeSales Then
                _showWorktimeSalesCommand.ShowWorktimeSales(_selectedDayData.TimeId.Value)
            End If
        End Sub

        Public Sub ShowEmploymentAccount()
            If Me.CanShowEmploymentAccount() Then
                _showEmploymentAccountCommand.ShowAccount(_selectedSettlement.EmploymentId)
            End If
        End Sub

        ''' <summary>
        ''' Applies the output of BatchProcessor.RecalculateAll to the repository and, when the
        ''' recalculated batch is the selected one, to the bound collections.
        ''' </summary>
        Private Sub RecalculateAll(input As SettlementCalculationInput)
            Dim recalculation = BatchProcessor.RecalculateAll(input)

            ' Results and settlements of a batch that is not on screen are only written to the
            ' repository.
            Dim actualBatchLoaded = Object.Equals(_selectedBatch, input.Batch)

            'update changed
            For Each e In recalculation.ChangedBookings
                _repository.Bookings.MarkAsChanged(e)
            Next

            For Each e In recalculation.ChangedResults
                _repository.ModelResults.MarkAsChanged(e)
            Next

            For Each e In recalculation.DeletedResults
                _repository.ModelResults.Delete(e)
                If actualBatchLoaded Then
                    _allModelResults.Remove(e)
                End If
            Next

            For Each e In recalculation.NewBookings
                ' At most one new booking per settlement is tracked since the last save. Further
                ' new bookings for a settlement already in the set are not added.
                If Not _settlementsWithNewBookings.Contains(e.SettlementId.Value) Then
                    _createdBookingsSinceLastSave.Add(e.BookingUID)
                    _settlementsWithNewBookings.Add(e.SettlementId.Value)
                    _repository.Bookings.Add(e)
                End If
            Next

            For Each e In recalculation.NewResults
                _repository.ModelResults.Add(e)

                If actualBatchLoaded Then
                    _allModelResults.Add(e)
                End If
            Next

            ' Nullified bookings are handled after new ones, so a booking created earlier in this
            ' pass can be removed again here.
            For Each e In recalculation.NullifiedBookings
                ' A booking created since the last save was never stored, so it is deleted
                ' outright. This frees its settlement to receive a new booking. Older bookings are
                ' marked changed instead, so the nullified state is saved.
                If _createdBookingsSinceLastSave.Contains(e.BookingUID) Then
                    _repository.Bookings.Delete(e)
                    _createdBookingsSinceLastSave.Remove(e.BookingUID)
                    _settlementsWithNewBookings.Remove(e.SettlementId.Value)
                Else
                    _repository.Bookings.MarkAsChanged(e)
                End If
            Next

            If actualBatchLoaded Then
                ' New settlements are shown only when their batch is the loaded one.
                For Each x In recalculation.NewSettlements
                    _settlements.Add(x)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets the recalculation flag and re-raises every Can* property that reads it.
        ''' </summary>
        Private Sub OnRecalculationStateChanged(started As Boolean)
            _isRecalculating = started

            Me.OnPropertyChanged(NameOf(Me.CanSaveChanges))
            Me.OnPropertyChanged(NameOf(Me.CanRecalculateAllSettlements))
            Me.OnPropertyChanged(NameOf(Me.CanRecalculateSettlement))
            Me.OnPropertyChanged(NameOf(Me.CanAddSettlement))
            Me.OnPropertyChanged(NameOf(Me.CanCreateBatch))
            Me.OnPropertyChanged(NameOf(Me.CanDeleteSettlement))
        End Sub

        Public ReadOnly Property CanPrint As Boolean
            Get
                ' Printing depends only on the report command being available.
                Return _showSettlementReportCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Pushes an edited worktime into each cache that is loaded. Caches that are still Nothing
        ''' are skipped.
        ''' </summary>
        Private Sub UpdateWorktimeInData(time As Worktime)
            If _settlements IsNot Nothing Then
                Me.UpdateTimeInSettlement(time)
            End If
            If _allModelResults IsNot Nothing Then
                Me.UpdateTimeInModelResults(time)
            End If
            If _employmentData IsNot Nothing Then
                Me.UpdateTimeInDayData(time)
            End If
        End Sub

        Private Sub UpdateTimeInSettlement(time As Worktime)
            ' Uses the first settlement of the employment whose OutDate and NewEmploymentDate
            ' contain no elements.
            Dim settlement As Settlement = _settlements.FirstOrDefault(Function(x) x.EmploymentId = time.EmploymentId AndAlso Not x.OutDate.Any() AndAlso Not x.NewEmploymentDate.Any())
            If settlement IsNot Nothing Then
                Dim stateToCopy = settlement.Worktimes.FirstOrDefault(Function(x) x.Id = time.Id)
                If stateToCopy IsNot Nothing Then
                    ' The existing worktime object is updated in place, so objects bound to it
                    ' keep the same instance.
                    stateToCopy.CopyFrom(time)
                End If
            End If
        End Sub

        Private Sub UpdateTimeInModelResults(time As Worktime)
            ' Only results of the same employment with WageEnd on or after the worktime's start
            ' day and no NewEndDate entries are touched. A result ending the day before
            ' WorkStart.Date is skipped.
            Dim resultsToUpdate As List(Of ModelResult) = _allModelResults.Where(Function(r) r.EmploymentId = time.EmploymentId AndAlso r.WageEnd >= time.WorkStart.Date AndAlso Not r.NewEndDate.Any()).ToList()
            For resultIndex = 0 To resultsToUpdate.Count - 1
                Dim result As ModelResult = resultsToUpdate(resultIndex)
                For timeResultIndex = 0 To result.UsedWorktimes.Count - 1
                    Dim timeResult As WorktimeResult = result.UsedWorktimes(timeResultIndex)
                    If timeResult.TimeId = time.Id Then
                        ' A result can hold several entries for the same time, and each matching
                        ' entry is updated.
                        timeResult.UpdateFromTime(time)
                    End If
                Next
            Next
        End Sub

        Private Sub UpdateTimeInDayData(time As Worktime)
            ' Day rows are matched by time id only. The first match is updated.
            Dim data As EmploymentDayData = _employmentData.FirstOrDefault(Function(x) x.TimeId = time.Id)

            If data IsNot Nothing Then
                data.Break = time.Break
                data.State = time.State
                data.WorkEnd = time.WorkEnd
                data.WorkStart = time.WorkStart
            End If
        End Sub

        ''' <summary>
        ''' Bundles the user's shortname, the companies and the batch types for loading. The
        ''' shortname is Nothing when no name command is present.
        ''' </summary>
        Private Function GetMetadata() As Tuple(Of String, ReadOnlyCollection(Of Company), IList(Of [Type]))
            Return New Tuple(Of String, ReadOnlyCollection(Of Company), IList(Of [Type]))(
                _getObjectNameCommand?.GetEmployeeShortname(_userEmploymentId),
                GetCompanies(),
                GetBatchTypes())
        End Function

        Private Function GetCompanies() As ReadOnlyCollection(Of Company)
            ' Companies are limited to _filteredCompanies and ordered by SortId, then Name.
            Dim companies = _repository.Companies.GetCompanies(_filteredCompanies).OrderBy(Function(company) company.SortId).ThenBy(Function(company) company.Name).ToList()
            Return New ReadOnlyCollection(Of Company)(companies)
        End Function

        Private Function GetBatchTypes() As IList(Of [Type])
            Dim result As New List(Of [Type])()
            ' The leading entry with an empty Guid is the "no type" choice, so it always comes
            ' first before the sorted stored types.
            result.Add(New [Type]() With {
                       .Name = _localizationService?.NoTypeLongName,
                       .TypeUID = Guid.Empty
                       })
            result.AddRange(_repository.Types.GetTypes(TypTypen.AbrechnungslaufTyp, False, Nothing).OrderBy(Function(type) type.SortId).ThenBy(Function(type) type.Name))
            Return result
        End Function

        Private Function GetBatches() As ObservableCollection(Of Batch)
            ' Lists batches of the filtered companies for _batchesYear, newest interval start
            ' first, with ties broken by interval end and then creation time.
            Dim result As New ObservableCollection(Of Batch)(_repository.Batches.GetBatches(_filteredCompanies, _batchesYear).OrderByDescending(Function(x) x.IntervalStart).ThenByDescending(Function(x) x.IntervalEnd).ThenByDescending(Function(x) x.CreatedAt))
            Return result
        End Function

        ''' <summary>
        ''' Loads a batch's model results, fetches the employments they refer to for the batch
        ''' interval, and builds one settlement per employment from the full result list. Both the
        ''' results and the settlements are returned.
        ''' </summary>
        Private Function GetSettlements(batch As Batch) As Tuple(Of List(Of ModelResult), ObservableCollection(Of Settlement))
            Dim results As New List(Of ModelResult)(_repository.ModelResults.GetResults(batch.Id))
            Dim employmentIDs = results.Select(Function(x) x.EmploymentId).Distinct()
            ' Each employment id is requested once.
            Dim employments = _getCalculationDataCommand.GetEmployments(employmentIDs, batch.IntervalStart, batch.IntervalEnd, _selectedBatch.TypeId)

            ' Settlements are ordered by employee id.
            Dim settlements As New ObservableCollection(Of Settlement)(employments.OrderBy(Function(x) x.EmployeeId).Select(Function(x) x.GetSettlement(batch, results)))
            Return New Tuple(Of List(Of ModelResult), ObservableCollection(Of Settlement))(results, settlements)
        End Function

        ''' <summary>
        ''' Only this class can change the saving flag. The setter re-raises every Can* property
        ''' that depends on it, then IsSaving itself.
        ''' </summary>
        Public Property IsSaving As Boolean
            Get
                Return _isSaving
            End Get
            Private Set(value As Boolean)
                _isSaving = value
                Me.OnPropertyChanged(NameOf(Me.CanSaveChanges))
                Me.OnPropertyChanged(NameOf(Me.CanAddSettlement))
                Me.OnPropertyChanged(NameOf(Me.CanDeleteSettlement))
                Me.OnPropertyChanged(NameOf(Me.CanRecalculateAllSettlements))
                Me.OnPropertyChanged(NameOf(Me.CanRecalculateSettlement))
                Me.OnPropertyChanged(NameOf(Me.CanCreateBatch))
                Me.OnPropertyChanged(NameOf(Me.IsSaving))
            End Set
        End Property

        Public ReadOnly Property CanSaveChanges As Boolean
            Get
                ' Saving needs pending changes and is blocked while another save or a
                ' recalculation is running.
                Return Not _isSaving AndAlso Not _isRecalculating AndAlso Me.HasChanges
            End Get
        End Property

#End Region

    End Class

End Namespace
