' Collects everything a batch calculation needs from the repository on background tasks, and
' starts batch reports, workproofs and single-worktime refreshes. GetBatchCalculationData bundles
' employments, holidays, bookings, surcharge groups and export options into one
' SettlementCalculationInput. The selected batch, its settlements and the model results are shared
' view-model state. IsBusy or the BusyOperations counter is raised around each slow call.
Imports HumanResourcesEnums
Imports Models
Imports Models.Cashbook
Imports Models.Holidays
Imports Models.Settlements
Imports Models.Transfer
Imports Utils
Imports ViewModels.Settlements.Commands
Imports ViewModels.Settlements.Util

Namespace Settlements
Partial Public Class SettlementViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' The batch, settlements and results are copied to locals before the first await, so the
    ''' returned input holds the values from the moment of the call.
    ''' </summary>
    Private Async Function GetBatchCalculationData(employmentIds As IEnumerable(Of Guid)) As Task(Of SettlementCalculationInput)

        Dim batch = _selectedBatch
        Dim settlements = _settlements
        Dim results = _allModelResults

        ' Employments are loaded for the batch's interval and type, off the calling thread.
        Dim employments = Await Task.Run(Function() As IList(Of Employment)
                                             Return _getCalculationDataCommand.GetEmployments(employmentIds, batch.IntervalStart, batch.IntervalEnd, batch.TypeId)
                                         End Function).ConfigureAwait(False)

        ' Holidays are read for the businesses of the employments actually loaded.
        Dim businessIds = (From e In employments Select e.BusinessId).Distinct().ToList()

        Dim holidays = Await Task.Run(Function() As HolidaysResult
                                          ' Min and First throw on an empty settlement list, so
                                          ' this task fails when the batch has no settlements.
                                          Dim firstDay = (From w In _settlements Select w.FirstDay.Date).Min
                                          ' The range runs to the latest LastDay plus 20 days:
                                          ' settlements ending on 31 January read holidays through
                                          ' 20 February.
                                          Dim lastDay = (From w In _settlements Select w.LastDay.Date).OrderByDescending(Function(s) s).First().AddDays(20)
                                          Return _repository.Holidays.GetHolidaysByBusiness(businessIds, firstDay, lastDay)
                                      End Function).ConfigureAwait(False)

        Dim bookings = Await Task.Run(Function() As IList(Of Models.Cashbook.Booking)
                                          Return _repository.Bookings.GetSettlementBookings(batch.Id)
                                      End Function).ConfigureAwait(False)
        ' Keyed by the result each booking was made for; ToDictionary throws if two bookings share one.
        Dim bookingsByResult = bookings.ToDictionary(Function(b) b.SettlementId.Value, Function(b) b)

        ' Surcharge groups come back as a dictionary keyed by Guid.
        Dim surchargeGroups = Await Task.Run(Function() As Dictionary(Of Guid, SurchargeGroup)
                                                 Return GetSurchargeGroups()
                                             End Function).ConfigureAwait(False)

        Dim exportOptions = Await _repository.ExportOptions.GetAllExportOptionsAsync().ConfigureAwait(False)
        ' Keyed by ModelId; duplicate ModelIds make ToDictionary throw.
        Dim exportOptionsByModel = exportOptions.ToDictionary(Function(e) e.ModelId, Function(e) e)


        ' The other fields of the input are only loaded here. Batch, BatchResults and
        ' BatchSettlements are the snapshots taken at entry.
        Return New SettlementCalculationInput() With {
            .Batch = batch,
            .BatchBookingsByResult = bookingsByResult,
            .BatchResults = results,
            .BatchSettlements = settlements,
            .Employments = employments,
            .ExportOptionsByModel = exportOptionsByModel,
            .Holidays = holidays,
            .SurchargeGroups = surchargeGroups
            }

    End Function

    ''' <summary>
    ''' Does nothing when no batch is selected. A missing report command also makes the background
    ''' call do nothing, though IsBusy is still toggled.
    ''' </summary>
    Public Async Sub ShowBatchReport()
        If Not IsBatchSelected Then Return

        IsBusy = True
        Await Task.Factory.StartNew(Sub() _showSettlementReportCommand?.ShowBatchReport(_selectedBatch.Id))
        IsBusy = False
    End Sub

    ''' <summary>
    ''' generates the workproof of all settlements of the currently selected batch
    ''' </summary>
    Public Async Sub ShowWorkingProofReport(Optional includeEmptyDays As Boolean = True)
        If Not IsBatchSelected Then Return
        IsBusy = True
        ' Distinct keeps employments that have several settlements in the batch from being passed
        ' more than once.
        Await Task.Factory.StartNew(Sub() _showSettlementReportCommand?.ShowWorkproof(_selectedBatch.Id, (From s In _settlements Select s.EmploymentId).Distinct, {ZeitenStatusEinsatz.Geloescht}, includeEmptyDays))
        IsBusy = False
    End Sub

    Public Async Sub ShowSingleWorkingProofReport(Optional includeEmptyDays As Boolean = True)
        If Not IsBatchSelected OrElse _selectedSettlement Is Nothing Then Return
        IsBusy = True
        ' Same as the batch workproof, but only for the selected settlement's employment.
        Await Task.Factory.StartNew(Sub() _showSettlementReportCommand?.ShowWorkproof(_selectedBatch.Id, {_selectedSettlement.EmploymentId}, {ZeitenStatusEinsatz.Geloescht}, includeEmptyDays))
        IsBusy = False
    End Sub

    ''' <summary>
    ''' The Finally block keeps BusyOperations balanced on success, on the early return when no
    ''' worktime is found, and on errors. Errors go to the exception handler and are not rethrown.
    ''' </summary>
    Public Async Function UpdateWorktimeAsync(ByVal id As Guid) As Task
        Try
            BusyOperations += 1
            Dim worktime = Await Task.Run(Function() _repository.Worktimes.GetWorktime(id))
            If worktime Is Nothing Then Return
            UpdateWorktimeInData(worktime)
            Await RecalculateSummaries()

        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingTimes, ex, "UpdateWorktimeAsync")
        Finally
            BusyOperations -= 1
        End Try
    End Function
End Class
End Namespace
